' Re-raises Chromium's browser-created callback as a .NET event so the owning client can react to
' it.
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Friend NotInheritable Class LifeSpanHandler
        Inherits CefLifeSpanHandler

        Public Event AfterCreated(browser As CefBrowser)

        Protected Overrides Sub OnAfterCreated(browser As CefBrowser)
            RaiseEvent AfterCreated(browser)
        End Sub
    End Class
End Namespace
