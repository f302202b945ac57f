' Presents one saved search and turns user commands into service calls and events. Apply only
' raises ApplySavedSearch with the current search. Rename and Delete first go through
' SavedSearchService, and only then raise Renamed or Deleted so a listening owner can update its
' list. After a rename, the SavedSearch property is replaced by the object the service returns, so
' listeners should read the property rather than keep the earlier instance.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.SavedSearches
    Public Class SavedSearchViewModel
        Inherits NotifyPropertyChangedBase

        Public Event ApplySavedSearch(search As SavedSearch)
        Public Event Deleted(id As Guid)
        Public Event Renamed(search As SavedSearch)

        Public Property Type As ContentType

        Private _savedSearch As SavedSearch

        Public Property SavedSearch As SavedSearch
            Get
                Return _savedSearch
            End Get
            Private Set(value As SavedSearch)
                ' This is a reference comparison. Assigning the same instance raises nothing,
                ' while a different instance with identical data still raises change notification.
                If value Is _savedSearch Then
                    Return
                End If

                _savedSearch = value
                NotifyPropertiesChanged(NameOf(SavedSearch))
            End Set
        End Property

        Private ReadOnly _savedSearchService As SavedSearchService

        ''' <summary>
        ''' The lambda reads SavedSearch when the command runs, so after a rename the replaced
        ''' object is the one applied.
        ''' </summary>
        Public ReadOnly Property ApplyCommand As ICommand = New ActionCommand(Sub() RaiseEvent ApplySavedSearch(SavedSearch), True, "SavedSearches - Apply")

        Public ReadOnly Property RenameCommand As ICommand = New ActionCommand(AddressOf Rename, True, "SavedSearches - Rename")

        Public ReadOnly Property DeleteCommand As ICommand = New ActionCommand(Sub() Delete(), True, "SavedSearches - Delete")

        Public Sub New(type As ContentType, savedSearch As SavedSearch, savedSearchService As SavedSearchService)
            _savedSearchService = savedSearchService
            Me.Type = type
            Me.SavedSearch = savedSearch
        End Sub

        Private Sub Rename()
            Dim previousName = SavedSearch.Name
            ' Every stored name except the current one goes to the prompt. For example, with names
            ' A, B and C while renaming B, the prompt receives A and C.
            Dim availableNames = _savedSearchService.GetSavedSearchesNames().Except({previousName}).ToList()

            Dim newName = SavedSearchUserInteractionHelper.GetSavedSearchName(Messages.LibraryV2.SavedSearches.RenameSearch,
                                                                              Messages.LibraryV2.SavedSearches.EnterNewName,
                                                                              Messages.LibraryV2.SavedSearches.ActionButtonLabel,
                                                                              availableNames)

            ' A Nothing result or an unchanged name skips both the service call and the Renamed
            ' event.
            If newName Is Nothing OrElse newName = previousName Then
                Return
            End If

            ' Setting the property raises PropertyChanged before Renamed fires, so event handlers
            ' already see the returned object.
            SavedSearch = _savedSearchService.RenameSavedSearch(SavedSearch, newName)
            RaiseEvent Renamed(SavedSearch)
        End Sub

        Private Sub Delete()
            ' The service is called only on explicit confirmation; any other choice returns
            ' without changes.
            If Not ConfirmDeletion(SavedSearch.Name) Then
                Return
            End If

            _savedSearchService.Delete(SavedSearch.Id)
            ' The event carries only the Id. This view model still holds the deleted search
            ' afterwards.
            RaiseEvent Deleted(SavedSearch.Id)
        End Sub

        Private Shared Function ConfirmDeletion(searchName As String) As Boolean
            Dim message = String.Format(Messages.LibraryV2.SavedSearches.ConfirmSearchDeletionDetails, searchName)
            ' The prompt service is resolved from the Ninject kernel on each call, since this
            ' shared method has no injected instance.
            Dim userPromptService = NinjectKernel.Get(Of IUserPromptService)()
            ' Cancel is made the default button, so a default action dismisses the prompt without
            ' deleting. Only UserChoices.Confirmation returns True.
            Dim choice = userPromptService.Warn(
                New UserWarningParameters(Messages.LibraryV2.SavedSearches.ConfirmSearchDeletionWindowTitle, message) _
                    .WithCustomConfirmButtonText(Messages.Common2.Ok) _
                    .WithCancelAsDefaultButton(True))
            Return choice = UserChoices.Confirmation
        End Function
    End Class
End Namespace
