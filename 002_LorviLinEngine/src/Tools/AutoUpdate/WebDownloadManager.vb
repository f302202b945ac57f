' Implements the download manager contract by starting one web download per update and handing the
' job to an action given at construction. No queue is kept: AnyRemainingJobs always reports False
' and ProcessCurrentJobs does nothing. Cancellation is cooperative: TryCancel only sets a flag,
' and the next progress callback cancels the WebClient transfer.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports LorviLin.Common.Bits
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Common.OnlineFileStorage.DownloadManager
Imports LorviLin.Common.UpdateItem
Imports LorviLin.Engine.Tools.UpdateItem

Namespace Tools.AutoUpdate
    Public Class WebDownloadManager
        Implements IDownloadManager

        Private Const ZipExtension As String = ".zip"

        ''' <summary>
        ''' Only ever set to True, by TryCancel, and never reset. After a cancel, every later
        ''' download on this instance is cancelled at its first progress report.
        ''' </summary>
        Private Dim _cancelDownload As Boolean = False
        Private ReadOnly _afterDownloadAction As Action(Of IDownloadJob)

        Public Sub New(afterDownloadAction As Action(Of IDownloadJob))
            _afterDownloadAction = afterDownloadAction
        End Sub

        Public Function AnyRemainingJobs() As Boolean Implements IDownloadManager.AnyRemainingJobs
            Return False
        End Function

        Public Sub ProcessCurrentJobs() Implements IDownloadManager.ProcessCurrentJobs

        End Sub

        Public Sub TryCancel(reason As String) Implements IDownloadManager.TryCancel
            Me._cancelDownload = True
        End Sub

        Public Sub CreateAndStartDownloadJob(update As IUpdate, localFolder As DirectoryInfo) Implements IDownloadManager.CreateAndStartDownloadJob
            Dim remoteFileName As String = update.UpdateFile.FullName
            ' The local file is named after the update version plus .zip. For example, a version
            ' that prints as 2.3.1 gives <folder>\2.3.1.zip.
            Dim localFileName As String = Path.Combine(localFolder.FullName, update.Version.ToString() & ZipExtension)

            Dim job = New LocalFileDownloadJob(remoteFileName, localFileName)
            Dim webDownloading As New Common.WebDownloading()
            ' The download runs fire-and-forget, so this method returns before the transfer ends.
            ' The completion handler ignores its event arguments, so any error or cancellation
            ' they carry is not checked before OnDownloadEnd runs.
            webDownloading.LaunchFileDownloadAsync(New Uri(remoteFileName), localFileName, AddressOf OnDownloadProgressChanged, Sub(sender As Object, args As AsyncCompletedEventArgs)
                                                                                                                                   OnDownloadEnd(job)
                                                                                                                               End Sub).FireAndForget(Nothing)
        End Sub

        Private Sub OnDownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
            If Not Me._cancelDownload Then Return

            ' The sender is cast directly, so this handler relies on the progress event being
            ' raised by a WebClient.
            Dim webClient = DirectCast(sender, WebClient)
            webClient.CancelAsync()
        End Sub

        Private Sub OnDownloadEnd(job As IDownloadJob)
            ' This runs from a download callback with no caller to receive exceptions. Failures in
            ' the after-download action are therefore logged with the remote path and swallowed.
            Try
                Me._afterDownloadAction.Invoke(job)
            Catch ex As Exception
                Log.[Error]("[AutoUpdate] Could not install " & job.RemoteFileName, ex)
            End Try
        End Sub
    End Class
End Namespace
