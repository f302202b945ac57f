' Reads and updates a filter selections preference, keyed by library URL.
Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    Public Interface IDynamicLibraryFilterSelectionsPreferenceRepository
        Function Read(libraryUrl As String) As FilterSelectionsPreference
        Sub Update(libraryUrl As String, filterSelectionsPreference As FilterSelectionsPreference)
    End Interface
End Namespace
