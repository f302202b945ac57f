' Uploads a local customization file to the SharePoint library named by the current repository
' settings. It then stamps the uploaded file with the customization's metadata as JSON in its
' lorvilin field, the same field the repository reads when listing. CopyAsync, the override this
' class supplies to its base, runs the blocking upload on a thread-pool thread.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Common.SharePoint.Customization
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.UIControllers

Namespace Config.UpdateSystem.Controllers.SharePoint
    Public Class SharepointCustomizationExporter
        Inherits CustomizationExporterBase
        Private ReadOnly _sharePointContextFactory As SharePointContextFactory

        Public Sub New(ByVal customization As Customization, ByVal sharePointContextFactory As SharePointContextFactory, configFolder As DirectoryInfo)
            MyBase.New(customization, configFolder)
            _sharePointContextFactory = sharePointContextFactory
        End Sub

        Private Sub Copy(ByVal source As String, ByVal destination As String)
            
            Dim pathStr = EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
            Dim pathType = EffectiveSettings.EffectiveSettings.Instance.CustomizationPathType
            
            If pathType = PathType.Automatic Then
                pathType = Common.Helpers.PathHelper.ResolvePathType(pathStr)
            End If
            
            ' The context is rebuilt on every call from the current settings, with an Automatic
            ' path type resolved from the path string.
            Using sharePointDocumentLibraryWrapper As New SharePointDocumentLibraryWrapper(_sharePointContextFactory.BuildForCustomization(pathStr.ToStructuredPath(), pathType))
                Using stream = New FileInfo(source).OpenRead()
                    Dim onlineFileWrapper As IOnlineFileWrapper = sharePointDocumentLibraryWrapper.UploadFile(destination, stream)
                    ' Metadata is written to the online file the upload returns, while the library
                    ' wrapper is still open. A file without this field is skipped by the
                    ' repository listing.
                    SetCustomizationInformation(onlineFileWrapper)
                End Using
            End Using
        End Sub


        ''' <summary>
        ''' Uses the same serializer the repository uses to read the field back, so both sides agree
        ''' on its format.
        ''' </summary>
        Private Sub SetCustomizationInformation(ByVal file As IOnlineFileWrapper)
            Dim information As SharePointCustomizationInformation = Customization.ToSharepointCustomization()
            Dim json = SharePointCustomizationInformationSerializer.Serialize(information)
            file.TrySetValue("lorvilin", json)
        End Sub

        Protected Overrides Async Function CopyAsync(source As String, destination As String) As Task
            ' Task.Run keeps the synchronous SharePoint and file I/O off the caller's thread.
            Await Task.Run(Sub() Copy(source, destination))
        End Function
    End Class
End Namespace
