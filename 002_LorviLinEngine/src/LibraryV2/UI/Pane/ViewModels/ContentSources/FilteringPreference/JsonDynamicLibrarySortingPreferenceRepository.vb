Imports LorviLin.Common.Serialization

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    ''' <summary>
    ''' Every library's sorting preference; a library with no saved preference reads as the default
    ''' SortingPreference.
    ''' </summary>
    Public Class JsonDynamicLibrarySortingPreferenceRepository
        Inherits JsonDynamicLibraryPreferenceRepository(Of SortingPreference)
        Implements IDynamicLibrarySortingPreferenceRepository

        Public Sub New(serializationService As IFileSerializationService)
            MyBase.New(serializationService, "DynamicLibrarySortingPreferences.json")
        End Sub

        Public Function Read(libraryUrl As String) As SortingPreference Implements IDynamicLibrarySortingPreferenceRepository.Read
            Return ReadPreference(libraryUrl)
        End Function

        Public Sub Update(libraryUrl As String, sortingPreference As SortingPreference) Implements IDynamicLibrarySortingPreferenceRepository.Update
            UpdatePreference(libraryUrl, sortingPreference)
        End Sub
    End Class
End Namespace
