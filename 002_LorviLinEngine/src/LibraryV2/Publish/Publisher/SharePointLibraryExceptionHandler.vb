Imports System.IO
Imports LorviLin.Common.Exceptions
Imports Messages = LorviLin.Common.Language.Messages

Namespace LibraryV2.Publish.Publisher
    ''' <summary>
    ''' Turns a failed write of a library file on SharePoint into the message the user is shown.
    ''' </summary>
    Friend Class SharePointLibraryExceptionHandler
        Public Shared Sub ThrowUserMessageException(ex As Exception, fullPath As String)
            If TypeOf ex Is ErrorMessageException Then Return
            If TypeOf ex Is UnauthorizedAccessException Then Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Publish.NoPermission, fullPath), ex)
            If TypeOf ex Is IOException Then Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Publish.FileInUse, fullPath), ex)
        End Sub
    End Class
End Namespace
