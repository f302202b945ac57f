Imports System.IO
Imports LorviLin.Common.Serialization

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    ''' <summary>
    ''' Keeps every library's sorting preference in one JSON file of the user's folder, keyed by
    ''' library URL. A library with no saved preference reads as the default SortingPreference.
    ''' </summary>
    Public Class JsonDynamicLibrarySortingPreferenceRepository
        Implements IDynamicLibrarySortingPreferenceRepository

        Private ReadOnly _serializationService As IFileSerializationService
        Private ReadOnly _filePath As String = Path.Combine(LorviLin.Common.Config.FileSystem.LorviLinUserFolder.FullName, "Content", "DynamicLibrarySortingPreferences.json")

        Public Sub New(serializationService As IFileSerializationService)
            _serializationService = serializationService
        End Sub

        Public Function Read(libraryUrl As String) As SortingPreference Implements IDynamicLibrarySortingPreferenceRepository.Read
            Dim preference As SortingPreference
            ReadAll().TryGetValue(libraryUrl, preference)
            Return preference
        End Function

        Public Sub Update(libraryUrl As String, sortingPreference As SortingPreference) Implements IDynamicLibrarySortingPreferenceRepository.Update
            Dim preferences = ReadAll()
            preferences(libraryUrl) = sortingPreference
            Directory.CreateDirectory(Path.GetDirectoryName(_filePath))
            _serializationService.SaveTo(preferences, _filePath)
        End Sub

        Private Function ReadAll() As Dictionary(Of String, SortingPreference)
            If Not File.Exists(_filePath) Then Return New Dictionary(Of String, SortingPreference)
            Return If(_serializationService.LoadFrom(Of Dictionary(Of String, SortingPreference))(_filePath), New Dictionary(Of String, SortingPreference))
        End Function
    End Class
End Namespace
