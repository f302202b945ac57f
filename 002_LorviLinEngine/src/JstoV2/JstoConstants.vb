' Holds the custom domain names used for engine resources and communication, request paths treated
' as the index page, and development server connection settings.
Namespace JstoV2
Friend Class JstoConstants
    Public Const JstoResourceDomain As String = "lorvilin-jsto"
    Public Const JstoCommunicationDomain As String = "lorvilin-jsto-com"
    Public Shared ReadOnly Property IndexAliases As String() = {
            "/",
            "/screenshot"
        }

    Public Shared ReadOnly Property DevServerHost As String = "localhost"
    Public Shared ReadOnly Property DevServerPort As Integer = 3000
    Public Shared ReadOnly Property DevServerScheme As String = "http"
End Class
End Namespace
