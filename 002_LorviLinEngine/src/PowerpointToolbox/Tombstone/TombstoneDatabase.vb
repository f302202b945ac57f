' Describes one tombstone database by its name, its parent folder in the library, its local parent
' path, its parent path from config, and a settable flag for whether it is available locally. The
' only computed member is the list of versions. It is built from the names of the ".sqlite" files
' in the library folder, with each file name minus its extension parsed as an integer.
Imports System.IO
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.Tombstone

Namespace PowerpointToolbox.Tombstone
Friend Class TombstoneDatabase
    Implements ITombstoneDatabase

    Private Const SqliteFileNamePattern As String = "*.sqlite"

    Public Sub New(name As String, pathToParentFolderInLibrary As IFolder,
                   pathToParentFolderLocally As String, pathToParentFolderInConfig As String)
        Me.Name = name
        Me.ParentFolderInLibrary = pathToParentFolderInLibrary
        Me.PathToParentFolderLocally = pathToParentFolderLocally
        Me.PathToParentFolderInConfig = pathToParentFolderInConfig
    End Sub

    Public Overrides Function ToString() As String
        Return $"name: {Name}, path in library: {ParentFolderInLibrary}, local path: {PathToParentFolderLocally}, path in config: {PathToParentFolderInConfig}"
    End Function

    Public ReadOnly Property Name As String Implements ITombstoneDatabase.Name
    Public ReadOnly Property ParentFolderInLibrary As IFolder Implements ITombstoneDatabase.ParentFolderInLibrary
    Public ReadOnly Property PathToParentFolderLocally As String Implements ITombstoneDatabase.PathToParentFolderLocally
    Public ReadOnly Property PathToParentFolderInConfig As String Implements ITombstoneDatabase.PathToParentFolderInConfig

    Public ReadOnly Property SqliteVersionsInLibrary As List(Of Integer) Implements ITombstoneDatabase.SqliteVersionsInLibrary
        Get
            Dim parentFolder = Me.ParentFolderInLibrary
            ' The library folder is queried again on every read and nothing is cached, so the
            ' result follows the folder's current contents.
            Dim sqliteFilesInLibrary As List(Of IFile) = parentFolder.EnumerateFiles(SqliteFileNamePattern).ToList()
            ' Versions keep the folder's enumeration order and are not sorted or de-duplicated.
            Return sqliteFilesInLibrary.Select(AddressOf FileNameToVersion).ToList()
        End Get
    End Property

    Private Shared Function FileNameToVersion(file As IFile) As Integer
        ' For example, "12.sqlite" gives "12" and so version 12.
        Dim versionName = Path.GetFileNameWithoutExtension(file.Name)
        Dim version As Integer
        ' A name such as "v12.sqlite" fails to parse, logs an error and adds 0 to the list, so
        ' several bad files all show up as 0.
        If Not Integer.TryParse(versionName, version) Then
            Log.Error($"[Tombstone] Invalid version for {file.Name}.")
            Return 0
        End If

        Return version
    End Function

    ''' <summary>
    ''' This is the only writable property; the other values are fixed by the constructor.
    ''' </summary>
    Public Property AvailableLocally As Boolean Implements ITombstoneDatabase.AvailableLocally
End Class
End Namespace
