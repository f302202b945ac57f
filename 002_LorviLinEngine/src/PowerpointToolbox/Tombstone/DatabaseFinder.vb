Imports System.IO
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace PowerpointToolbox.Tombstone
    ''' <summary>
    ''' The tombstone databases of this installation: those of the libraries, those installed with
    ''' the configuration and those already copied locally (one folder each, named after the
    ''' database), merged by DatabaseMatcher.
    ''' </summary>
    Friend Class DatabaseFinder
        Private ReadOnly _folderInConfig As DirectoryInfo
        Private ReadOnly _localFolder As DirectoryInfo
        Private ReadOnly _libraryRoots As IEnumerable(Of ILibraryRoot)
        Private ReadOnly _duplicateDetector As DatabaseDuplicateDetector

        Public Sub New(folderInConfig As DirectoryInfo, localFolder As DirectoryInfo, libraryRoots As IEnumerable(Of ILibraryRoot), duplicateDetector As DatabaseDuplicateDetector)
            _folderInConfig = folderInConfig
            _localFolder = localFolder
            _libraryRoots = libraryRoots
            _duplicateDetector = duplicateDetector
        End Sub

        Public Function GetDatabases() As List(Of ITombstoneDatabase)
            Dim inLibraries As New List(Of ITombstoneDatabase)
            For Each root In _libraryRoots
                For Each remote In root.GetRemoteTombstoneDatabases()
                    _duplicateDetector.AddDatabase(remote.Name, root.FriendlyName)
                    If inLibraries.Any(Function(db) db.Name = remote.Name) Then Continue For
                    inLibraries.Add(New TombstoneDatabase(remote.Name, remote.Folder, LocalPath(remote.Name), ConfigPath(remote.Name)))
                Next
            Next
            Return New DatabaseMatcher(_localFolder).GetDatabases(inLibraries, FolderNames(_folderInConfig), FolderNames(_localFolder))
        End Function

        Private Shared Function FolderNames(folder As DirectoryInfo) As List(Of String)
            If Not folder.Exists Then Return New List(Of String)
            Return folder.EnumerateDirectories().Select(Function(d) d.Name).ToList()
        End Function

        Private Shared Function LocalPath(name As String) As String
            Return Path.Combine(TombstonePaths.ToLocalFolder, name)
        End Function

        Private Shared Function ConfigPath(name As String) As String
            Return Path.Combine(TombstonePaths.ToFolderInConfig, name)
        End Function

        ''' <summary>
        ''' A database known only by its folder in the configuration or the local folder.
        ''' </summary>
        Public Shared Function BuildDatabase(name As String) As ITombstoneDatabase
            Return New TombstoneDatabase(name, Nothing, LocalPath(name), ConfigPath(name))
        End Function
    End Class
End Namespace
