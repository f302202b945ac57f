' Checks each resource request before it loads and lets every one continue, rewriting some URLs
' only in debug builds.
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Public Class RequestHandler
        Inherits CefRequestHandler

        Private Const DevServerHost As String = "localhost"
        Private Const DevServerPort As Integer = 3000
        Private Const DevServerScheme As String = "http"

        Protected Overrides Function OnBeforeResourceLoad(browser As CefBrowser, frame As CefFrame, request As CefRequest, callback As CefRequestCallback) As CefReturnValue
            Dim requestUri As New UriBuilder(request.Url)
            ' In debug builds, requests to the lorvilin-jsto host go to the local dev server on
            ' port 3000.
            If requestUri.Host = "lorvilin-jsto" Then
#If DEBUG Then
                Dim newUri As New UriBuilder(requestUri.ToString()) With {
                    .Scheme = DevServerScheme,
                    .Host = DevServerHost,
                    .Port = DevServerPort
                }
                request.Url = newUri.ToString()
#End If
            End If
            ' Continue lets the load go ahead at once without using the callback.
            Return CefReturnValue.[Continue]
        End Function
    End Class
End Namespace
