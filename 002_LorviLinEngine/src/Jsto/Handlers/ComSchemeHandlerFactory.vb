Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Public Class ComSchemeHandlerFactory
        Inherits CefSchemeHandlerFactory

        ' Define EmitterDictionary, which holds Emitter delegates
        ' to pass to each created ComRequestHandler
        Public Shared ReadOnly EmitterDictionary As New Dictionary(Of Integer, Action(Of JavaScriptAction))()

        Protected Overrides Function Create(browser As CefBrowser, frame As CefFrame, schemeName As String, request As CefRequest) As CefResourceHandler
            ' Throws KeyNotFoundException unless an emitter was registered under this browser's
            ' Identifier before its first request.
            Return New ComRequestHandler(EmitterDictionary(browser.Identifier))
        End Function

    End Class
End Namespace
