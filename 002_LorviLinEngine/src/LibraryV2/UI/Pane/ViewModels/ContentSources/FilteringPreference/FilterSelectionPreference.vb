' Serializable structures for filter selection preferences: a named on/off entry and a list of
' such entries, both marked for JSON by the filter selections preference repository.
Imports LorviLin.Common.Attributes

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    <Serializable>
    <SerializedIn("JsonDynamicLibraryFilterSelectionsPreferenceRepository", Method.Json, "")>
    Public Structure FilterSelectionPreference
        Public Name As String
        Public Selected As Boolean
    End Structure

    <Serializable>
    <SerializedIn("JsonDynamicLibraryFilterSelectionsPreferenceRepository", Method.Json, "")>
    Public Structure FilterSelectionsPreference
        Public Value As List(Of FilterSelectionPreference)
    End Structure
End Namespace
