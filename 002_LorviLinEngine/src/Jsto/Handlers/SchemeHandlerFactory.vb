' Builds a resource handler for each scheme request by calling the function given at construction,
' ignoring the browser, frame, scheme name and request.
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Public Class SchemeHandlerFactory
        Inherits CefSchemeHandlerFactory

        Private ReadOnly _handlerGetter As Func(Of CefResourceHandler)

        Public Sub New(handlerGetter As Func(Of CefResourceHandler))
            _handlerGetter = handlerGetter
        End Sub

        Protected Overrides Function Create(browser As CefBrowser, frame As CefFrame, schemeName As String, request As CefRequest) As CefResourceHandler
            Return _handlerGetter.Invoke()
        End Function
    End Class
End Namespace
