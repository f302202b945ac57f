' A serializable sorting preference holding a sort key and a direction, marked for JSON by the
' sorting preference repository.
Imports LorviLin.Common.Attributes

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    <Serializable>
    <SerializedIn("JsonDynamicLibrarySortingPreferenceRepository", Method.Json, "")>
    Public Structure SortingPreference
        Public IsAscending As Boolean
        Public Key As String
    End Structure

End Namespace
