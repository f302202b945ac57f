' Answers accessibility questions for a library root stored on the file system. It turns the
' root's path into a DirectoryInfo on every access and queries it for existence, read-only state,
' and whether its files can be listed.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers

Namespace LibraryV2.LibraryRoots.Accessibility
Friend Class FileSystemLibraryAccessibility
    Inherits LibraryAccessibility

    Private ReadOnly Property LibraryDirectory As DirectoryInfo
        Get
            Dim path As FileSystemPath = LibraryRoot.Path
            Return path.GetDirectoryInfo
        End Get
    End Property

    Public Sub New(libraryRoot As ILibraryRoot)
        MyBase.New(libraryRoot)
    End Sub

    Public Overrides Function LibraryIsReadOnly() As Boolean
        Return LibraryDirectory.IsReadOnly()
    End Function

    <DebuggerNonUserCode>
    Public Overrides Function LibraryIsAccessible() As Boolean

        ' Listing the files is the probe. Any exception, such as a missing directory or denied
        ' access, is reported as not accessible.
        Try
            LibraryDirectory.GetFiles()
        Catch
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function LibraryExists() As Boolean
        Return LibraryDirectory.Exists
    End Function

End Class
End Namespace
