' Handler attached to a CoreWebView2 instance and detached from it.
Imports Microsoft.Web.WebView2.Core

Namespace JstoV2.Handlers.Interface
    Public Interface IEdgeHandler
        Sub Attach(ByVal coreWebView2 As CoreWebView2)
        Sub Detach()
    End Interface
End Namespace
