Imports LorviLin.Common.SharePoint
Imports LorviLin.Common.SharePoint.DocumentLibrary

Namespace LibraryV2.LibraryRoots
    ''' <summary>
    ''' A library root kept in a SharePoint document library. It is reached like any root, and
    ''' also names the user its SharePoint connection is signed in as.
    ''' </summary>
    Public Class OnlineLibraryRoot
        Inherits LibraryRoot

        Friend Sub New(friendlyName As String, unexpandedPath As String, libraryType As PathType)
            MyBase.New(friendlyName, unexpandedPath, libraryType)
        End Sub

        Public Function GetUserName() As String
            Dim context = SharePointService.Instance.SharePointContextFactory.BuildForLibrary(Path, LibraryType)
            Return New SharePointDocumentLibraryWrapper(context).GetUserName
        End Function
    End Class
End Namespace
