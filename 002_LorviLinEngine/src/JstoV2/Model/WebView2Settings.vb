' WebView2 configuration; its only option is a language string.
Namespace JstoV2.Model
    Public Class WebView2Settings
        Public Property Language As String
    End Class
End Namespace
