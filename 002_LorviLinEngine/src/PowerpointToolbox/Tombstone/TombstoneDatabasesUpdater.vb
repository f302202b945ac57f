' Brings each tombstone database's local folder up to date. For each database in turn it creates
' the local folder if needed, hands the database to ServiceProvider for the update, and then
' copies the JSON config file into that folder. The config is taken from the library folder when
' one is set, or otherwise from the config path on disk. Errors during the config copy are logged
' and not rethrown, so the loop goes on to the next database.
Imports System.IO
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository

Namespace PowerpointToolbox.Tombstone
Class TombstoneDatabasesUpdater
    Private Const ConfigFileSearchPattern = "*.json"

    Public Sub New()
    End Sub

    Public Shared Sub LaunchLocalDatabasesUpdate(tombstoneDatabases As List(Of ContentRepository.Tombstone.ITombstoneDatabase))
        For Each database In tombstoneDatabases
            ' The folder must exist before the update and the config copy write into it.
            If Not Directory.Exists(database.PathToParentFolderLocally) Then
                Directory.CreateDirectory(database.PathToParentFolderLocally)
            End If

            Call ServiceProvider.UpdateLocalDatabase(database)
            ' we need to download the config file even we don't update the db
            Call CopyConfigFile(database)
        Next
    End Sub

    Private Shared Sub CopyConfigFile(database As ContentRepository.Tombstone.ITombstoneDatabase)
        Try
            Dim sourceFolder As IFolder = GetSourceFolder(database)
            ' The null-conditional stops here when no source folder was found; only a file whose
            ' name exactly equals the configured config file name is taken.
            Dim sourceConfigFile As IFile = sourceFolder?.EnumerateFiles(ConfigFileSearchPattern).
                FirstOrDefault(Function(f) f.Name = Constants.TombstoneDBConfigFilename)
            If sourceConfigFile Is Nothing Then
                Return
            End If

            Dim localConfigFilePath As String = Path.Combine(database.PathToParentFolderLocally,
                Constants.TombstoneDBConfigFilename)
            ' Removes any earlier local copy first, so the copied file takes its place.
            FileDeleter.SaferDelete(localConfigFilePath)
            sourceConfigFile.CopyTo(localConfigFilePath)
        Catch e As Exception
            Log.Error($"Failed to download config file for database {database.Name}: {e.Message}")
        End Try
    End Sub

    Private Shared Function GetSourceFolder(database As ContentRepository.Tombstone.ITombstoneDatabase) As IFolder
        ' The library folder wins over the config path; the config path is checked on disk only
        ' when no library folder is set.
        If database.ParentFolderInLibrary IsNot Nothing Then
            Return database.ParentFolderInLibrary
        End If

        Dim sourceFolder As New LocalFolder(database.PathToParentFolderInConfig)
        If Not sourceFolder.Exists Then
            Return Nothing
        End If

        Return sourceFolder
    End Function
End Class
End Namespace
