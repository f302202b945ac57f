' Exception with a caller-supplied message, derived directly from Exception.
Namespace Jsto.Exceptions
Public Class ChromiumUpdateException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
End Namespace
