' Wraps one customization found in an intranet repository folder and fetches it with a plain
' synchronous file copy to the local path.
Imports System.IO

Imports LorviLin.Common
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers

Namespace Config.UpdateSystem.Controllers.Intranet
    Friend Class IntranetCustomizationPackage
        Inherits CustomizationPackage

        Private ReadOnly _repositoryPath As String

        Protected Overrides ReadOnly Property RemoteFileName As String

        Public Sub New(metadata As Customization, repositoryPath As String)
            MyBase.New(metadata)
            Me._repositoryPath = repositoryPath
            Me.RemoteFileName = Path.Combine(Me._repositoryPath, metadata.FileName)
        End Sub

        Protected Overrides Function DownloadAsync(localFilePath As String) As Threading.Tasks.Task(Of Boolean)
            Logging.Log.Info("[ConfigUpdate] Entering customization download...")
            ' RemoteFileName already holds the combined path, and Path.Combine returns it
            ' unchanged when it is rooted.
            Dim remoteFile As String = Path.Combine(Me._repositoryPath, Me.RemoteFileName)
            Dim fileToDownload = New FileInfo(remoteFile)
            ' CopyTo without overwrite throws if localFilePath already exists; the returned task
            ' is always already complete with True.
            fileToDownload.CopyTo(localFilePath)

            Return Threading.Tasks.Task.FromResult(True)
        End Function
    End Class
End Namespace
