' HTTP-style response with body bytes, status code and text, and headers in one string.
Namespace JstoV2.Model
    Public Class EdgeRequestResponse
        Public Property Content As Byte()
        Public Property StatusCode As Integer
        Public Property StatusText As String
        Public Property Headers As String
    End Class
End Namespace
