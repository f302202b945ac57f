' Moves install folders out of the way into numbered subfolders ("0" to "9999") of one
' to-be-deleted folder, and empties that folder in the background. Staging, backup and restore all
' rely on GetABackupFolderThatIsNotCreatedYet to pick the lowest free number. BackupFolder returns
' that path so a caller can later pass it to RestoreFolder. TryEmptyAsync deletes what the folder
' holds at the moment of the call.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem.Controllers.BackendControllers
    Public Class InstallFolderRecycleBin

        ''' <summary>
        ''' Read once when the type is initialised; later changes to the configured path are not
        ''' seen here.
        ''' </summary>
        Public Shared ReadOnly ToBeDeletedFolder As DirectoryInfo = Common.Config.FileSystem.ToBeDeletedFolder

        Private Shared ReadOnly _lock As New Object

        ''' <summary>
        ''' Tries a move first; if the move throws, deletes the folder in place; if that also
        ''' throws, only an error is logged and nothing propagates.
        ''' </summary>
        Public Shared Sub StageForDeletionOrDeleteIfFailed(folder As DirectoryInfo)
            Try
                StageForDeletion(folder.FullName)
                Logging.Log.Info($"[ConfigUpdate] Moved { folder.Name } to { ToBeDeletedFolder.FullName }")
            Catch
                Try
                    DirectoryInfoExtensions.SaferDeleteFolderAndContent(folder)
                    Logging.Log.Info($"[ConfigUpdate] Fall back to manual delete. { folder.Name } deleted.")
                Catch
                    Logging.Log.Error($"[ConfigUpdate] Fall back to manual delete failed. { folder.Name } NOT deleted.")
                End Try
            End Try
        End Sub

        Private Shared Sub StageForDeletion(folderPath As String)
            Dim folder = New DirectoryInfo(folderPath)

            ' A missing folder is skipped without error.
            If folder.Exists Then
                Dim newPath = GetABackupFolderThatIsNotCreatedYet().FullName
                folder.MoveTo(newPath)
            End If
        End Sub

        ''' <summary>
        ''' Returns at once without waiting; errors while listing are swallowed, and deletion errors
        ''' are logged by Empty on the thread pool.
        ''' </summary>
        Public Shared Sub TryEmptyAsync()
            Try
                If ToBeDeletedFolder.Exists = False Then
                    Return
                End If

                ' The lists are a snapshot, so anything staged after this point waits for the next
                ' call.
                Dim directories = ToBeDeletedFolder.GetDirectories().ToList()
                Dim files = ToBeDeletedFolder.GetFiles().ToList()

                Task.Run(Sub() Empty(directories, files))

                Logging.Log.Info("[ConfigUpdate] Empty install recycle bin folder task started.")
            Catch
                'Ignore and return silently
            End Try
        End Sub

        Private Shared Sub Empty(folders As List(Of DirectoryInfo), files As List(Of FileInfo))
            Try
                FileDeleter.SaferDeleteContent(folders, files)
                Logging.Log.Info("[ConfigUpdate] Empty install recycle bin folder task finished successfully.")
            Catch ex As Exception
                Logging.Log.Error("[ConfigUpdate] Empty install recycle bin folder task failed.", ex)
            End Try
        End Sub

        ''' <summary>
        ''' With keepCopy the source stays and a copy goes to the backup; otherwise the source
        ''' itself moves and no longer exists at folderPath.
        ''' </summary>
        Public Shared Function BackupFolder(folderPath As String, keepCopy As Boolean) As String
            Dim backupFolderPath = GetABackupFolderThatIsNotCreatedYet().FullName

            If keepCopy Then
                CommonTools.DirectoryCopy(folderPath, backupFolderPath)
            Else
                MoveTo(folderPath, backupFolderPath)
            End If

            Return backupFolderPath
        End Function

        ''' <summary>
        ''' DirectoryInfo.MoveTo throws when the destination already exists, so the caller has to
        ''' clear restoreDestinationPath first.
        ''' </summary>
        Public Shared Sub RestoreFolder(backUpPath As String, restoreDestinationPath As String)
            MoveTo(backUpPath, restoreDestinationPath)
        End Sub

        ''' <summary>
        ''' Scans 0, 1, 2 and so on, and returns the first name with no directory, e.g. "2" when "0"
        ''' and "1" exist. The folder is not created here. Throws once all 10000 names are taken.
        ''' </summary>
        Private Shared Function GetABackupFolderThatIsNotCreatedYet() As DirectoryInfo
            SyncLock _lock
                Dim index = 0

                While index <= 9999
                    Dim nextFolder = Path.Combine(ToBeDeletedFolder.FullName, index.ToString())
                    If Directory.Exists(nextFolder) = False Then
                        Return New DirectoryInfo(nextFolder)
                    End If
                    index += 1
                End While
            End SyncLock

            Throw New Exception("[ConfigUpdate] cannot get an empty backup folder")
        End Function

        Private Shared Sub MoveTo(sourceFolderPath As String, newFolderPath As String)
            Dim directoryToMove = New DirectoryInfo(sourceFolderPath)
            directoryToMove.MoveTo(newFolderPath)
        End Sub
    End Class
End Namespace
