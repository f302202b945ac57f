' Reads and updates a sorting preference, keyed by library URL.
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    Public Interface IDynamicLibrarySortingPreferenceRepository
        Function Read(libraryUrl As String) As SortingPreference
        Sub Update(libraryUrl As String, sortingPreference As SortingPreference)
    End Interface
End Namespace
