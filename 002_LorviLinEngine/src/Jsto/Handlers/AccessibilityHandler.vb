' Receives Chromium accessibility tree and location change notifications and discards both, since
' each override has an empty body.
Imports Xilium.CefGlue

Namespace Jsto.Handlers
    Friend Class AccessibilityHandler
        Inherits CefAccessibilityHandler

        Protected Overrides Sub OnAccessibilityTreeChange(value As CefValue)
        End Sub

        Protected Overrides Sub OnAccessibilityLocationChange(value As CefValue)
        End Sub
    End Class
End Namespace
