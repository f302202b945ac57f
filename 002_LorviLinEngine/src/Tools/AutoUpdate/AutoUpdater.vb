Imports System.Threading.Tasks
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate

Namespace Tools.AutoUpdate
    ''' <summary>
    ''' The update that runs in the background: it looks for a newer version on the web and in the
    ''' local network folder and downloads it, the web package through the web download manager,
    ''' the local one by copy; the installer takes each package once it is downloaded. While a
    ''' download is still running, only the current jobs are processed.
    ''' </summary>
    Public Class AutoUpdater
        Inherits UpdaterBase
        Implements IAutoUpdater

        Private ReadOnly _localFileDownloadManager As LocalFileDownloadManager

        Public Sub New(updaterKernel As UpdaterKernel, localFileDownloadManager As LocalFileDownloadManager)
            MyBase.New(updaterKernel)
            _localFileDownloadManager = localFileDownloadManager
        End Sub

        Public Function AutoUpdateAsync() As Task Implements IAutoUpdater.AutoUpdateAsync
            Return Task.Run(AddressOf AutoUpdate)
        End Function

        Private Sub AutoUpdate()
            If DownloadManager.AnyRemainingJobs() OrElse _localFileDownloadManager.AnyRemainingJobs() Then
                Log.Info("[AutoUpdate] A download is still running: processing it")
                DownloadManager.ProcessCurrentJobs()
                _localFileDownloadManager.ProcessCurrentJobs()
                Return
            End If

            Dim update = UpdatePreparer.GetUpdateToDownload()
            If update Is Nothing Then Return

            Dim webUpdate = TryCast(update, WebUpdate.WebUpdate)
            If webUpdate?.RestrictionInformations?.UpdateRestriction = UpdateRestriction.Deactivated Then
                Log.Info("[AutoUpdate] Updates are deactivated for this account")
                Return
            End If

            Log.Info($"[AutoUpdate] Downloading version {update.Version}")
            Dim manager As IDownloadManager = If(webUpdate IsNot Nothing, DownloadManager, _localFileDownloadManager)
            manager.CreateAndStartDownloadJob(update, Folders.Download)
        End Sub
    End Class
End Namespace
