Imports System.IO

Namespace LibraryV2.UI.Tree.ViewModel.Folder
    ''' <summary>
    ''' Checks on the local file system.
    ''' </summary>
    Friend NotInheritable Class FileSystemInfoHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' True when a file or a folder stands at the path.
        ''' </summary>
        Public Shared Function FileOrDirectoryExists(path As String) As Boolean
            Return File.Exists(path) OrElse Directory.Exists(path)
        End Function
    End Class
End Namespace
