Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.WPF

Namespace LibraryV2.UI.Pane
    ''' <summary>
    ''' A dynamic library tab: one content source, its filters and its items. The filters load on
    ''' the first selection of the tab. The settings build it from the source alone, to list it.
    ''' </summary>
    Public Class ContentSourceViewModel
        Inherits ContentSourceViewModelBase
        Implements IWithFiltering

        Private ReadOnly _contentProviderService As IContentProviderReadServiceWithTemplates

        Public Sub New(source As ContentSource, contentProviderService As IContentProviderReadServiceWithTemplates, arrangeViewModel As IArrangeViewModel, paneHost As IPaneHost, filterPreferenceRepository As IDynamicLibraryFilterSelectionsPreferenceRepository, sortingPreferenceRepository As IDynamicLibrarySortingPreferenceRepository, savedSearchService As SavedSearchService)
            MyBase.New(source.FriendlyName, ContentSourceType.FromContentTypeAndUrl(source.ContentType, source.Url), False, paneHost)
            Url = source.Url
            _contentProviderService = contentProviderService

            ' The filters the user chose to show for this source are shown again.
            Dim filterSelections = If(filterPreferenceRepository.Read(source.Url).Value, New List(Of FilterSelectionPreference))
            ContentSourceFiltersViewModel = New ContentSourceFiltersViewModel(contentProviderService, Sub() UpdateResultsAsync().FireAndForget(), New MessageAreaViewModel, Nothing, New PreferenceSensitiveFilterViewModelFactory(New SettableFilterViewModelFactory, filterSelections), savedSearchService)
            ContentItemsViewModel = New ContentItemsViewModel(Nothing)
        End Sub

        Public Sub New(source As ContentSource, contentProviderFactory As ContentProviderFactory)
            MyBase.New(source.FriendlyName, ContentSourceType.FromContentTypeAndUrl(source.ContentType, source.Url), False, Nothing)
            Url = source.Url
        End Sub

        Public ReadOnly Property Url As String

        Public ReadOnly Property ContentSourceFiltersViewModel As ContentSourceFiltersViewModel Implements IWithFiltering.ContentSourceFiltersViewModel

        Public Property ContentItemsViewModel As ContentItemsViewModel

        ''' <summary>
        ''' Loads the filters the first time the tab is selected; their arrival updates the results.
        ''' </summary>
        Public Sub InitializeIfNeeded()
            ContentSourceFiltersViewModel.InitializeIfNeeded()
        End Sub

        Private Async Function UpdateResultsAsync() As Task
            Dim filters = ContentSourceFiltersViewModel
            ContentItemsViewModel.TotalItemsCount = Await _contentProviderService.SearchAndFilterGetResultCountAsync(filters.ActiveFilters, filters.TextSearch)
            NotifyPropertyChanged(NameOf(ContentItemsViewModel))
        End Function

        Protected Overrides Sub OnLeavingTab()
        End Sub

        Protected Overrides Sub OnEnteringTab()
        End Sub
    End Class
End Namespace
