Imports LorviLin.Common.Serialization

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    ''' <summary>
    ''' Every library's filter selections; a library with no saved preference reads as the default
    ''' FilterSelectionsPreference, whose Value is Nothing.
    ''' </summary>
    Public Class JsonDynamicLibraryFilterSelectionsPreferenceRepository
        Inherits JsonDynamicLibraryPreferenceRepository(Of FilterSelectionsPreference)
        Implements IDynamicLibraryFilterSelectionsPreferenceRepository

        Public Sub New(serializationService As IFileSerializationService)
            MyBase.New(serializationService, "DynamicLibraryFilterSelectionsPreferences.json")
        End Sub

        Public Function Read(libraryUrl As String) As FilterSelectionsPreference Implements IDynamicLibraryFilterSelectionsPreferenceRepository.Read
            Return ReadPreference(libraryUrl)
        End Function

        Public Sub Update(libraryUrl As String, filterSelectionsPreference As FilterSelectionsPreference) Implements IDynamicLibraryFilterSelectionsPreferenceRepository.Update
            UpdatePreference(libraryUrl, filterSelectionsPreference)
        End Sub
    End Class
End Namespace
