Imports LorviLin.Common.SharePoint.DocumentLibrary

Namespace LibraryV2.LibraryRoots
    ''' <summary>
    ''' Builds the library root a settings entry or a cached unit names.
    ''' </summary>
    Public Class LibraryRootFactory
        Public Shared Function Build(friendlyName As String, unexpandedPath As String, libraryType As PathType) As ILibraryRoot
            If libraryType = PathType.SharePoint OrElse libraryType = PathType.SharePointOnPremises Then
                Return New OnlineLibraryRoot(friendlyName, unexpandedPath, libraryType)
            End If
            Return New LibraryRoot(friendlyName, unexpandedPath, libraryType)
        End Function
    End Class
End Namespace
