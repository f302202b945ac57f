' Sends every resource request to the local development server by replacing only the scheme, host
' and port of the requested URI, so path and query survive, and answers with a 302 redirect to
' that address.
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Engine.JstoV2.Handlers.[Interface]
Imports LorviLin.Engine.JstoV2.Model

Namespace JstoV2.Handlers
    Public Class DevResourceProvider
        Implements IResourceProvider

        Public Function GetResource(request As CoreWebView2WebResourceRequest) As EdgeRequestResponse Implements IResourceProvider.GetResource
            'In the dev environment, the SPA is hosted by the local npm server
            Dim requestUri = New Uri(request.Uri)

            Dim builder = New UriBuilder(requestUri) With {
                .Host = JstoConstants.DevServerHost,
                .Port = JstoConstants.DevServerPort,
                .Scheme = JstoConstants.DevServerScheme
            }
            Dim targetUri As String = builder.Uri.ToString


            ' The redirect has no content; only the Location header carries the target.
            Return New EdgeRequestResponse() With {.StatusCode = 302, .StatusText = "Found", .Headers = $"Location: {targetUri}"}
        End Function
    End Class
End Namespace
