' Represents a customization stored in the SharePoint library, where the metadata's own file name
' identifies the remote file. Downloading delegates to the manual downloader and then swaps that
' file name for the local path.
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers

Namespace Config.UpdateSystem.Controllers.SharePoint
    Friend Class SharePointCustomizationPackage
        Inherits CustomizationPackage

        Public Sub New(ByVal metadata As Customization)
            MyBase.New(metadata)
        End Sub
        
        Protected Overrides ReadOnly Property RemoteFileName As String
            Get
                Return Metadata.FileName
            End Get
        End Property

        ''' <summary>
        ''' Runs synchronously and returns an already completed task, so any download failure
        ''' propagates as an exception.
        ''' </summary>
        Protected Overrides Function DownloadAsync(ByVal localFilePath As String) As Task(Of Boolean)
            Dim sharePointDocumentLibraryWrapper As New SharepointManualCustomizationDownloader(SharePointService.Instance.SharePointContextFactory)
            sharePointDocumentLibraryWrapper.Download(Metadata, localFilePath)
            ' Must come after Download, which still needs the remote name from this field.
            Metadata.FileName = localFilePath
            Return Task.FromResult(True)
        End Function
    End Class
End Namespace
