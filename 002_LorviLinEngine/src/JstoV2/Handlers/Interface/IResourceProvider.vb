' Produces an EdgeRequestResponse for each given WebView2 web resource request.
Imports LorviLin.Engine.JstoV2.Model
Imports Microsoft.Web.WebView2.Core
Namespace JstoV2.Handlers.Interface
    Public Interface IResourceProvider
        Function GetResource(coreWebView2WebResourceRequest As CoreWebView2WebResourceRequest) As EdgeRequestResponse
    End Interface
End Namespace
