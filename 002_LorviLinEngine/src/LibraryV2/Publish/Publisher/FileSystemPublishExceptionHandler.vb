Imports System.IO
Imports LorviLin.Common.Exceptions
Imports Messages = LorviLin.Common.Language.Messages

Namespace LibraryV2.Publish.Publisher
    ''' <summary>
    ''' Turns a failed write of a library file on disk into the message the user is shown.
    ''' </summary>
    Friend Class FileSystemPublishExceptionHandler
        Public Shared Sub ThrowUserMessageException(ex As Exception, file As FileInfo)
            If TypeOf ex Is ErrorMessageException Then Return
            If TypeOf ex Is UnauthorizedAccessException Then Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Publish.NoPermission, file.FullName), ex)
            If TypeOf ex Is DirectoryNotFoundException Then Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Publish.NetworkPathNotFound, file.FullName), ex)
            If TypeOf ex Is IOException Then Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Publish.FileInUse, file.FullName), ex)
        End Sub
    End Class
End Namespace
