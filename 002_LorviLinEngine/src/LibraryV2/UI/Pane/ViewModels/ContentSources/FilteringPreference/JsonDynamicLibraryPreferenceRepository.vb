Imports System.IO
Imports LorviLin.Common.Serialization

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    ''' <summary>
    ''' Keeps every library's preference of one kind in one JSON file of the user's folder, keyed by
    ''' library URL. A library with no saved preference reads as the kind's default.
    ''' </summary>
    Public MustInherit Class JsonDynamicLibraryPreferenceRepository(Of TPreference)
        Private ReadOnly _serializationService As IFileSerializationService
        Private ReadOnly _filePath As String

        Protected Sub New(serializationService As IFileSerializationService, fileName As String)
            _serializationService = serializationService
            _filePath = Path.Combine(LorviLin.Common.Config.FileSystem.LorviLinUserFolder.FullName, "Content", fileName)
        End Sub

        Protected Function ReadPreference(libraryUrl As String) As TPreference
            Dim preference As TPreference
            ReadAll().TryGetValue(libraryUrl, preference)
            Return preference
        End Function

        Protected Sub UpdatePreference(libraryUrl As String, preference As TPreference)
            Dim preferences = ReadAll()
            preferences(libraryUrl) = preference
            Directory.CreateDirectory(Path.GetDirectoryName(_filePath))
            _serializationService.SaveTo(preferences, _filePath)
        End Sub

        Private Function ReadAll() As Dictionary(Of String, TPreference)
            If Not File.Exists(_filePath) Then Return New Dictionary(Of String, TPreference)
            Return If(_serializationService.LoadFrom(Of Dictionary(Of String, TPreference))(_filePath), New Dictionary(Of String, TPreference))
        End Function
    End Class
End Namespace
