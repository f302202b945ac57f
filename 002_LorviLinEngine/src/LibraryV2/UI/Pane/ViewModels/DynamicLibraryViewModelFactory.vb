' Builds a ContentSourceViewModel for each library content source, and keeps the pane-wide
' collaborators so that callers supply only the per-source data. The constructor stores the
' arrange view model, the pane host, the saved-search service and the filter and sorting
' preference repositories. Each CreateContentSourceViewModel call pairs those stored objects with
' the given ContentSource and read service. Every view model made by one factory therefore shares
' the same collaborator instances.
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference

Namespace LibraryV2.UI.Pane.ViewModels
Public Class DynamicLibraryViewModelFactory
    Private ReadOnly _arrangeViewModel As IArrangeViewModel
    Private ReadOnly _paneHost As IPaneHost
    Private ReadOnly _savedSearchService As SavedSearchService
    Private ReadOnly _filterPreferenceRepository As IDynamicLibraryFilterSelectionsPreferenceRepository
    Private ReadOnly _sortingPreferenceRepository As IDynamicLibrarySortingPreferenceRepository
    
    Public Sub New(arrangeViewModel As IArrangeViewModel, paneHost As IPaneHost, savedSearchService As SavedSearchService, filterPreferenceRepository As IDynamicLibraryFilterSelectionsPreferenceRepository, sortingPreferenceRepository As IDynamicLibrarySortingPreferenceRepository)
        _arrangeViewModel = arrangeViewModel
        _paneHost = paneHost
        _savedSearchService = savedSearchService
        _filterPreferenceRepository = filterPreferenceRepository
        _sortingPreferenceRepository = sortingPreferenceRepository
    End Sub

    Public Function CreateContentSourceViewModel(source As ContentSource, lazyContentProviderReadServiceWithTemplates As IContentProviderReadServiceWithTemplates) As ContentSourceViewModel
        
        ' The arguments follow ContentSourceViewModel's own parameter order, which puts the two
        ' preference repositories before the saved-search service, unlike this factory's
        ' constructor.
        Return New ContentSourceViewModel(source, lazyContentProviderReadServiceWithTemplates, _arrangeViewModel, _paneHost, _filterPreferenceRepository, _sortingPreferenceRepository, _savedSearchService)
    End Function
End Class
End Namespace
