' Keeps the browser from showing a right-click menu by emptying the menu model before display; the
' command, dismissal and custom-run hooks do nothing.
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Public Class ContextMenuHandler
        Inherits CefContextMenuHandler

        Protected Overrides Sub OnBeforeContextMenu(browser As CefBrowser, frame As CefFrame, state As CefContextMenuParams, model As CefMenuModel)
            model.Clear()
            ' NOT CALLING BASE FUNCTION TO SUPPRESS CONTEXT MENU
        End Sub

        Protected Overrides Function OnContextMenuCommand(browser As CefBrowser, frame As CefFrame, state As CefContextMenuParams, commandId As Integer, eventFlags As CefEventFlags) As Boolean
            ' No commands can arrive from an empty menu, so False simply leaves any command to
            ' Chromium.
            Return False
        End Function

        Protected Overrides Sub OnContextMenuDismissed(browser As CefBrowser, frame As CefFrame)
        End Sub

        Protected Overrides Function RunContextMenu(browser As CefBrowser, frame As CefFrame, parameters As CefContextMenuParams, model As CefMenuModel, callback As CefRunContextMenuCallback) As Boolean
            ' False tells Chromium to run its own menu, which here has no items because the model
            ' was cleared.
            Return False
        End Function
    End Class
End Namespace
