Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    ''' <summary>
    ''' The logo finder tab: a content source whose selected logos are kept across searches, and
    ''' where a missing logo can be requested.
    ''' </summary>
    Public Class BrandfetchViewModel
        Inherits ContentSourceViewModel

        Public Sub New(source As ContentSource, contentProviderService As IContentProviderReadServiceWithTemplates, arrangeViewModel As IArrangeViewModel, paneHost As IPaneHost, filterPreferenceRepository As IDynamicLibraryFilterSelectionsPreferenceRepository, sortingPreferenceRepository As IDynamicLibrarySortingPreferenceRepository, savedSearchService As SavedSearchService, userInfo As UserInfo, logoRequester As LogoRequester)
            MyBase.New(source, contentProviderService, arrangeViewModel, paneHost, filterPreferenceRepository, sortingPreferenceRepository, savedSearchService)
            ContentItemsViewModel = New BrandfetchContentItemsViewModel(logoRequester)
        End Sub
    End Class
End Namespace
