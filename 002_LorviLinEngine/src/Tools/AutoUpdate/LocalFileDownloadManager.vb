Imports System.IO
Imports System.Threading.Tasks
Imports LorviLin.Common.Bits
Imports LorviLin.Common.Logging

Namespace Tools.AutoUpdate
    ''' <summary>
    ''' Downloads an update by copying its package from the folder it was found in, on a
    ''' background task, then hands the job to the after-download action (the installer).
    ''' </summary>
    Public Class LocalFileDownloadManager
        Implements IDownloadManager

        Private Const ZipExtension As String = ".zip"

        Private ReadOnly _afterDownloadAction As Action(Of IDownloadJob)
        Private ReadOnly _runningCopies As New List(Of Task)
        Private _cancelDownload As Boolean

        Public Sub New(afterDownloadAction As Action(Of IDownloadJob))
            _afterDownloadAction = afterDownloadAction
        End Sub

        Public Function AnyRemainingJobs() As Boolean Implements IDownloadManager.AnyRemainingJobs
            SyncLock _runningCopies
                _runningCopies.RemoveAll(Function(copy) copy.IsCompleted)
                Return _runningCopies.Any()
            End SyncLock
        End Function

        ''' <summary>Copies run on their own: nothing to drive.</summary>
        Public Sub ProcessCurrentJobs() Implements IDownloadManager.ProcessCurrentJobs
        End Sub

        ''' <summary>A copy already started ends, but is not installed.</summary>
        Public Sub TryCancel(reason As String) Implements IDownloadManager.TryCancel
            Log.Info($"[AutoUpdate] Local download cancelled: {reason}")
            _cancelDownload = True
        End Sub

        Public Sub CreateAndStartDownloadJob(update As IUpdate, localFolder As DirectoryInfo) Implements IDownloadManager.CreateAndStartDownloadJob
            Dim job As New LocalFileDownloadJob(update.UpdateFile.FullName, Path.Combine(localFolder.FullName, update.Version.ToString() & ZipExtension))
            Dim copy = Task.Run(Sub() CopyAndHandOn(update, job))
            SyncLock _runningCopies
                _runningCopies.Add(copy)
            End SyncLock
        End Sub

        Private Sub CopyAndHandOn(update As IUpdate, job As LocalFileDownloadJob)
            Try
                update.UpdateFile.CopyTo(job.LocalFileName)
                If _cancelDownload Then Return
                _afterDownloadAction.Invoke(job)
            Catch ex As Exception
                Log.[Error]("[AutoUpdate] Could not download " & job.RemoteFileName, ex)
            End Try
        End Sub
    End Class
End Namespace
