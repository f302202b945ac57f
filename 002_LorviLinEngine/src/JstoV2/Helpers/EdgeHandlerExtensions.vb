' Extension methods that attach every handler in a sequence to one CoreWebView2, or detach them
' all, by calling each handler's own Attach or Detach.
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.JstoV2.Handlers.[Interface]

Namespace JstoV2.Helpers
    Public Module EdgeHandlerExtensions
        <System.Runtime.CompilerServices.Extension>
        Public Sub Attach(handlers As IEnumerable(Of IEdgeHandler), coreWebView2 As CoreWebView2)
            handlers.ForEach(Sub(handler) handler.Attach(coreWebView2))
        End Sub

        <System.Runtime.CompilerServices.Extension>
        Public Sub Detach(handlers As IEnumerable(Of IEdgeHandler))
            handlers.ForEach(Sub(handler) handler.Detach())
        End Sub
    End Module
End Namespace
