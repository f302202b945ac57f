' Deletes a customization file from the SharePoint library that the current repository settings
' point to. Each call reads the repository path and path type afresh, so a settings change applies
' to the next deletion.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces

Namespace Config.UpdateSystem.Controllers.SharePoint
    Friend Class SharepointCustomizationDeleter
        Implements ICustomizationDeleter

        Private ReadOnly _sharePointContextFactory As SharePointContextFactory

        Public Sub New(sharePointContextFactory As SharePointContextFactory)
            _sharePointContextFactory = sharePointContextFactory
        End Sub

        Public Sub Delete(customization As Customization) Implements ICustomizationDeleter.Delete
            Dim pathStr = EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
            Dim pathType = EffectiveSettings.EffectiveSettings.Instance.CustomizationPathType
            
            ' Automatic is resolved from the path string before the context is built, so the
            ' factory always receives a concrete path type.
            If pathType = PathType.Automatic Then
                pathType = Common.Helpers.PathHelper.ResolvePathType(pathStr)
            End If
            
            Using sharePointDocumentLibraryWrapper As New SharePointDocumentLibraryWrapper(_sharePointContextFactory.BuildForCustomization(pathStr.ToStructuredPath(), pathType))
                ' The customization's file name is used as the remote name inside the library.
                sharePointDocumentLibraryWrapper.DeleteFile(customization.FileName)
            End Using
        End Sub
    End Class
End Namespace
