' Supplies window bounds as floating-point rectangles, either for a given window handle or for the
' main window.
Namespace Onboarding.UI.Helpers
    Public Interface IWindowRectangleService
        Function GetWindowRectangle(windowHandle As IntPtr) As System.Drawing.RectangleF
        Function GetMainWindowRectangle() As System.Drawing.RectangleF
    End Interface
End Namespace
