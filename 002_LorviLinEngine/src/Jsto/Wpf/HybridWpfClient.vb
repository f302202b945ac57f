' Chromium client for the WPF host that gives Chromium fixed display, life-span, request and
' context-menu handlers and relays the life-span handler's after-created notification as its own
' BrowserCreated event.
Imports LorviLin.Engine.Jsto.Handlers
Imports Xilium.CefGlue

Namespace Jsto.Wpf
    Friend NotInheritable Class HybridWpfClient
        Inherits CefClient
        Implements IDisposable

        ''' <summary>
        ''' Each handler is created once per client, and every Get override returns that same
        ''' instance.
        ''' </summary>
        Private ReadOnly _lifeSpanHandler As New LifeSpanHandler()
        Private ReadOnly _contextMenuHandler As New ContextMenuHandler()
        Private ReadOnly _requestHandler As New RequestHandler()
        Private ReadOnly _displayHandler As New DisplayHandler()

        Public Event BrowserCreated(browser As CefBrowser)

        Public Sub New()
            ' This subscription stays in place until Dispose removes it.
            AddHandler _lifeSpanHandler.AfterCreated, AddressOf TriggerBrowserCreated
        End Sub

        Private Sub TriggerBrowserCreated(browser As CefBrowser)
            RaiseEvent BrowserCreated(browser)
        End Sub

        Protected Overrides Function GetDisplayHandler() As CefDisplayHandler
            Return _displayHandler
        End Function

        Protected Overrides Function GetLifeSpanHandler() As CefLifeSpanHandler
            Return _lifeSpanHandler
        End Function

        Protected Overrides Function GetRequestHandler() As CefRequestHandler
            Return _requestHandler
        End Function

        Protected Overrides Function GetContextMenuHandler() As CefContextMenuHandler
            Return _contextMenuHandler
        End Function

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Base disposal runs first, and only afterwards is the link to the life-span handler's
            ' event cut.
            Dispose(True)
            RemoveHandler _lifeSpanHandler.AfterCreated, AddressOf TriggerBrowserCreated
        End Sub
    End Class
End Namespace
