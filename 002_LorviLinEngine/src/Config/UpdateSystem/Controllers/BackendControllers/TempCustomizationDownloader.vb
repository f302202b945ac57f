Imports System.IO
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.SharePoint

Namespace Config.UpdateSystem.Controllers.BackendControllers
    ''' <summary>
    ''' Brings a customization file of a SharePoint or Google Drive repository into a local folder,
    ''' from which it is then installed like one of a local repository.
    ''' </summary>
    Public Class TempCustomizationDownloader

        Public Shared ReadOnly Property DownloadFolderPath As String
            Get
                Return Path.Combine(Global.LorviLin.Common.Config.FileSystem.GetOrCreateDownload.FullName, "TempCustomization")
            End Get
        End Property

        ''' <summary>
        ''' Empties the local folder, then puts the customization's file in it under the same name.
        ''' Failures throw.
        ''' </summary>
        Public Shared Sub DownloadLocally(customization As Customization, isSharePoint As Boolean)
            Dim folder As New DirectoryInfo(DownloadFolderPath)
            If folder.Exists Then
                folder.Delete(True)
            End If
            folder.Create()

            Dim localFilePath = Path.Combine(folder.FullName, customization.FileName)
            If isSharePoint Then
                Dim downloader As New SharepointManualCustomizationDownloader(SharePointService.Instance.SharePointContextFactory)
                downloader.Download(customization, localFilePath)
            Else
                File.Copy(Path.Combine(EffectiveSettings.Instance.RepositoryPath, customization.FileName), localFilePath)
            End If
        End Sub

    End Class
End Namespace
