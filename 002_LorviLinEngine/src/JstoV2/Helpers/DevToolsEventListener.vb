' Subscribes a handler to one named DevTools protocol event on a WebView2 instance for the
' listener's lifetime. The subscription starts in the constructor and is removed on Dispose.
Imports Microsoft.Web.WebView2.Core

Namespace JstoV2.Helpers
Public Class DevToolsEventListener
    Implements IDisposable

    ''' <summary>
    ''' Kept so Dispose can detach the same delegate instance that was attached.
    ''' </summary>
    Private ReadOnly _handler As EventHandler(Of CoreWebView2DevToolsProtocolEventReceivedEventArgs)
    Private ReadOnly _eventReceiver As CoreWebView2DevToolsProtocolEventReceiver

    Public Sub New(coreWebView2 As CoreWebView2, eventName As String, handler As EventHandler(Of CoreWebView2DevToolsProtocolEventReceivedEventArgs))
        Me._handler = handler
        Me._eventReceiver = coreWebView2.GetDevToolsProtocolEventReceiver(eventName)
        AddHandler Me._eventReceiver.DevToolsProtocolEventReceived, Me._handler
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Me._eventReceiver.DevToolsProtocolEventReceived, Me._handler
    End Sub
End Class
End Namespace
