Imports System.Collections.ObjectModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.SavedSearches
    ''' <summary>
    ''' The tab listing the user's saved searches of the dynamic libraries. The list is handed in
    ''' again each time the tab is selected.
    ''' </summary>
    Public Class SavedSearchesAsContentSourceViewModel
        Inherits ContentSourceViewModelBase
        Implements ISavedSearchesViewModel

        Private _savedSearches As ObservableCollection(Of SavedSearchViewModel)

        Public Sub New(paneHost As IPaneHost, savedSearches As IEnumerable(Of SavedSearchViewModel))
            MyBase.New(Messages.LibraryV2.SavedSearches.YourSavedSearches, ContentSourceType.SavedSearches, False, paneHost)
            _savedSearches = savedSearches.ToObservableCollection
        End Sub

        Public Property SavedSearches As ObservableCollection(Of SavedSearchViewModel) Implements ISavedSearchesViewModel.SavedSearches
            Get
                Return _savedSearches
            End Get
            Set(value As ObservableCollection(Of SavedSearchViewModel))
                _savedSearches = value
                NotifyPropertiesChanged(NameOf(SavedSearches), NameOf(HasSavedSearches))
            End Set
        End Property

        Public ReadOnly Property HasSavedSearches As Boolean
            Get
                Return _savedSearches.Any
            End Get
        End Property

        Public Sub Refresh(savedSearches As IEnumerable(Of SavedSearchViewModel))
            Me.SavedSearches = savedSearches.ToObservableCollection
        End Sub

        Protected Overrides Sub OnLeavingTab()
        End Sub

        Protected Overrides Sub OnEnteringTab()
        End Sub
    End Class
End Namespace
