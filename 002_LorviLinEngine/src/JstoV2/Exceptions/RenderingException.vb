' Declares a plain exception type for rendering failures.
Namespace JstoV2.Exceptions
Public Class RenderingException
    Inherits Exception

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
