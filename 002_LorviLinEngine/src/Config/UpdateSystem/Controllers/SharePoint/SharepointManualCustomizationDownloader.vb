' Downloads a customization's file from the SharePoint library configured in the current
' repository settings into a local destination path. The context is rebuilt on each call, with an
' Automatic path type first resolved from the path string, and the wrapper is disposed after the
' download.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings

Namespace Config.UpdateSystem.Controllers.SharePoint
    Friend Class SharepointManualCustomizationDownloader
        Private ReadOnly _sharePointContextFactory As SharePointContextFactory

        Public Sub New(sharePointContextFactory As SharePointContextFactory)
            _sharePointContextFactory = sharePointContextFactory
        End Sub

        Public Sub Download(ByVal customization As Customization, ByVal destination As String)
            Dim pathStr = EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
            Dim pathType = EffectiveSettings.EffectiveSettings.Instance.CustomizationPathType
            
            If pathType = PathType.Automatic Then
                pathType = PathHelper.ResolvePathType(pathStr)
            End If
            
            Using sharePointDocumentLibraryWrapper As New SharePointDocumentLibraryWrapper(_sharePointContextFactory.BuildForCustomization(pathStr.ToStructuredPath(), pathType))
                ' The metadata's file name must still hold the remote name here, not a local path.
                sharePointDocumentLibraryWrapper.DownloadFile(customization.FileName, destination)
            End Using
        End Sub
    End Class
End Namespace
