Imports System.IO
Imports LorviLin.Common.Serialization

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    ''' <summary>
    ''' Keeps every library's filter selections in one JSON file of the user's folder, keyed by
    ''' library URL. A library with no saved preference reads as the default FilterSelectionsPreference, whose Value is Nothing.
    ''' </summary>
    Public Class JsonDynamicLibraryFilterSelectionsPreferenceRepository
        Implements IDynamicLibraryFilterSelectionsPreferenceRepository

        Private ReadOnly _serializationService As IFileSerializationService
        Private ReadOnly _filePath As String = Path.Combine(LorviLin.Common.Config.FileSystem.LorviLinUserFolder.FullName, "Content", "DynamicLibraryFilterSelectionsPreferences.json")

        Public Sub New(serializationService As IFileSerializationService)
            _serializationService = serializationService
        End Sub

        Public Function Read(libraryUrl As String) As FilterSelectionsPreference Implements IDynamicLibraryFilterSelectionsPreferenceRepository.Read
            Dim preference As FilterSelectionsPreference
            ReadAll().TryGetValue(libraryUrl, preference)
            Return preference
        End Function

        Public Sub Update(libraryUrl As String, filterSelectionsPreference As FilterSelectionsPreference) Implements IDynamicLibraryFilterSelectionsPreferenceRepository.Update
            Dim preferences = ReadAll()
            preferences(libraryUrl) = filterSelectionsPreference
            Directory.CreateDirectory(Path.GetDirectoryName(_filePath))
            _serializationService.SaveTo(preferences, _filePath)
        End Sub

        Private Function ReadAll() As Dictionary(Of String, FilterSelectionsPreference)
            If Not File.Exists(_filePath) Then Return New Dictionary(Of String, FilterSelectionsPreference)
            Return If(_serializationService.LoadFrom(Of Dictionary(Of String, FilterSelectionsPreference))(_filePath), New Dictionary(Of String, FilterSelectionsPreference))
        End Function
    End Class
End Namespace
