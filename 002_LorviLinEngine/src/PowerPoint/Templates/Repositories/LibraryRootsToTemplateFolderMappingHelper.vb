Imports LorviLin.Common
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Templates.Repositories
    ''' <summary>
    ''' Keeps a case-insensitive map from library root paths, with trailing slashes trimmed, to
    ''' generated GUID folder names. The map is persisted as JSON at
    ''' Common.Config.FileSystem.LibraryRootsMap.
    ''' </summary>
    Public Class LibraryRootsToTemplateFolderMappingHelper
        Implements ILibraryRootsToTemplateFolderMappingHelper

        Private Readonly _libraryRootsController As ILibraryRootsController
        Private Readonly _serializationService As JsonFileSerializationService = New JsonFileSerializationService()
        ''' <summary>
        ''' The map is loaded or created on the first Map access, not in the constructor.
        ''' </summary>
        Private Readonly _map As Lazy(Of Dictionary(Of String, String)) = New Lazy(Of Dictionary(Of String, String))(AddressOf GetMap)

        Private ReadOnly Property Map As Dictionary(Of String, String)
            Get
                Return _map.Value
            End Get
        End Property

        Private Function GetMap() As Dictionary(Of String, String)
            ' An existing file wins. Roots added later get entries through
            ' GetTemplateFolderNameForRoot.
            If IO.File.Exists(Common.Config.FileSystem.LibraryRootsMap) Then
                Return DeserializeMap()
            Else
                Return InitializeMap()
            End If
        End Function

        Private Function DeserializeMap() As Dictionary(Of String, String)
            Return _serializationService.LoadFrom(Of Dictionary(Of String, String))(Common.Config.FileSystem.LibraryRootsMap).
                ToCaseInsensitiveDictionary()
        End Function

        Private Function InitializeMap() As Dictionary(Of String, String)
            ' ToDictionary throws when two roots differ only by trailing slashes, because they
            ' trim to the same key.
            Dim initialMapping = _libraryRootsController.GetLibraryRoots().
                ToDictionary(Function(libraryRoot) WithTrimmedSlashes(libraryRoot.Path.PathAsString),
                                    Function(libraryRoot) Guid.NewGuid().ToString()).
                ToCaseInsensitiveDictionary()

            ' The map is saved immediately so the generated GUIDs stay the same in later sessions.
            _serializationService.SaveTo(initialMapping, Common.Config.FileSystem.LibraryRootsMap)
            Return initialMapping
        End Function

        Public Sub New(libraryRootsController As ILibraryRootsController)
            _libraryRootsController = libraryRootsController
        End Sub

        Public Function RootMatchesRepositoryFolderName(rootUrl As String, repositoryFolderName As String) As Boolean Implements ILibraryRootsToTemplateFolderMappingHelper.RootMatchesRepositoryFolderName
            Dim expectedRepositoryFolder As String = String.Empty
            ' An unknown root returns False and does not add an entry.
            Return Map.TryGetValue(WithTrimmedSlashes(rootUrl), expectedRepositoryFolder) AndAlso expectedRepositoryFolder = repositoryFolderName
        End Function

        Public Function GetTemplateFolderNameForRoot(path As String) As String Implements ILibraryRootsToTemplateFolderMappingHelper.GetTemplateFolderNameForRoot
            Dim expectedRepositoryFolder As String = String.Empty
            Dim trimmedPath = WithTrimmedSlashes(path)
            If Not Map.TryGetValue(trimmedPath, expectedRepositoryFolder) Then

                'This use case was added after the initial version
                'If ever we add a new LibraryRoot, GetTemplateFolderNameForRoot will be called with its path. If we can't find a matching folder name
                'we'll add a new entry to the dictionary. Otherwise, we would end up with a null that would break the logic, leaving the user unable 
                'to do anything.
                Dim folderName = Guid.NewGuid().ToString()
                AddEntryToMap(trimmedPath, folderName)
                Return folderName
            End If

            Return expectedRepositoryFolder
        End Function

        Private Sub AddEntryToMap(path As String, folderName As String)
            ' The whole map is rewritten to the file on each new entry.
            Map.Add(path, folderName)
            _serializationService.SaveTo(Map, Common.Config.FileSystem.LibraryRootsMap)
        End Sub

        Private Function WithTrimmedSlashes(path As String) As String
            ' "C:\Lib\" and "C:\Lib/" both become "C:\Lib". Separators elsewhere in the path are
            ' left unchanged.
            Return path.TrimEnd("\"c, "/"c)
        End Function

    End Class

End Namespace
