' Empty CefClient subclass that adds no handlers of its own.
Imports Xilium.CefGlue

Namespace Jsto

    Public Class DevToolsClient
        Inherits CefClient

    End Class
End Namespace
