' Exception built from an HTTP status code, which is formatted into a fixed message about a failed
' server request.
Imports System.Net

Namespace Jsto.Exceptions
Public Class ChromiumUpdateRequestException
    Inherits Exception

    Public Sub New(statusCode As HttpStatusCode)
        MyBase.New($"Request to LorviLin server failed with code {statusCode}")
    End Sub
End Class
End Namespace
