' Picks the online storage backend for a library root from its path: Azure Blob Storage paths get
' a blob wrapper, and every other path is treated as SharePoint, with the injected factory
' building a context from the path and library type that is then wrapped as a document library.
Imports LorviLin.Common.AzureBlobStorage
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace Config.UpdateSystem

    Public Class OnlineFileStorageWrapperFactory

        Private ReadOnly _sharePointContextFactory As SharePointContextFactory

        Public Sub New(sharePointContextFactory As SharePointContextFactory)
            Me._sharePointContextFactory = sharePointContextFactory
        End Sub

        Public Function Create(libraryRoot As ILibraryRoot) As IOnlineFileStorageWrapper
            Dim libraryPath As StructuredPath = libraryRoot.Path
            If PathHelper.IsAzureBlobStoragePath(libraryPath.PathAsString) Then
                Return AzureBlobStorageWrapperFactory.BuildAzureBlobStorageWrapper(libraryPath)
            Else
                Dim context As SharePointContextWrapper = Me._sharePointContextFactory.BuildForLibrary(libraryPath, libraryRoot.LibraryType)
                Return New SharePointDocumentLibraryWrapper(context)
            End If
        End Function

    End Class

End Namespace
