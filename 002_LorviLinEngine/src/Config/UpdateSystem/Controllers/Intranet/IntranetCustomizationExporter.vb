' Exports a customization package to the intranet repository by copying it under a free
' "*.LorviLin.tmp" name and renaming it once the copy completes. GetRemotePath chooses and stores
' that name, and CopyAsync runs the copy through WebDownloading. OnDownloadProgressChanged reports
' progress and cancels; ExportCopyFinished then renames or removes the temporary file.
' GetRemotePath must run before the copy callbacks, since they use _remoteTmpPath.
Imports System.IO
Imports System.Net
Imports System.Threading.Tasks
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.UIControllers
Imports LorviLin.Engine.Tools.UI

Namespace Config.UpdateSystem.Controllers.Intranet
    Public Class IntranetCustomizationExporter
        Inherits CustomizationExporterBase

        Private Const TmpExtension As String = ".tmp"
        Private _remoteTmpPath As String

        Public Sub New(customization As Customization, configFolder As DirectoryInfo)
            MyBase.New(customization, configFolder)
        End Sub

        ''' <summary>
        ''' On cancel or error the .tmp file is removed. Otherwise ".tmp" is stripped, so the
        ''' package only gets its "*.LorviLin" name once fully written.
        ''' </summary>
        Private Sub ExportCopyFinished(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
            If Me.Canceled OrElse Me.Exception IsNot Nothing Then
                TryDeleteTempFile()
            Else
                Logging.Log.Info("[ConfigUpdate] Export : renaming remote file")
                Dim remoteTmp = New FileInfo(Me._remoteTmpPath)
                ' Strips the 4 characters of ".tmp", e.g. "Pack1.LorviLin.tmp" becomes
                ' "Pack1.LorviLin".
                remoteTmp.MoveTo(Me._remoteTmpPath.Substring(0, Me._remoteTmpPath.Length - TmpExtension.Length))
                Logging.Log.Info("[ConfigUpdate] Export terminated successfully")
            End If
        End Sub

        Private Sub OnDownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
            ThreadWaitForm.SetProgress(e.ProgressPercentage)

            If Me.Canceled Then
                ' Cancels the WebClient that raised the event; the completion handler then sees
                ' Canceled and deletes the partial file.
                CType(sender, WebClient).CancelAsync()
            End If
        End Sub

        Protected Overrides Function GetRemotePath() As String
            Dim remotePath = MyBase.GetRemotePath()
            Dim i = 1

            ' Each pass rewrites the current name, e.g. "Pack.LorviLin" becomes "Pack1.LorviLin",
            ' then "Pack12.LorviLin".
            While IO.File.Exists(remotePath)
                remotePath = remotePath.Replace(".LorviLin", i & ".LorviLin")
                i += 1
            End While

            Me._remoteTmpPath = remotePath + TmpExtension
            Return Me._remoteTmpPath
        End Function

        Private Sub TryDeleteTempFile()
            Dim tempFile As FileInfo = New FileInfo(Me._remoteTmpPath)
            tempFile.TrySaferDelete()
        End Sub

        Protected Overrides Async Function CopyAsync(source As String, destination As String) As Task
            ' The copy runs as a download of the source URI, which supplies the progress and
            ' completion callbacks used above.
            Dim downloader = New WebDownloading()
            Await downloader.LaunchFileDownloadAsync(New Uri(source),
                destination,
                AddressOf Me.OnDownloadProgressChanged,
                AddressOf Me.ExportCopyFinished)
        End Function
    End Class
End Namespace
