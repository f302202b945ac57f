Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Onboarding.UI.Helpers
    ''' <summary>
    ''' Window bounds on the screen in WPF units, for placing the onboarding messages.
    ''' </summary>
    Public Class WindowRectangleService
        Implements IWindowRectangleService

        Public Function GetWindowRectangle(windowHandle As IntPtr) As RectangleF Implements IWindowRectangleService.GetWindowRectangle
            Return WindowPosition.GetRectangle(New ManagedWindow(windowHandle))
        End Function

        Public Function GetMainWindowRectangle() As RectangleF Implements IWindowRectangleService.GetMainWindowRectangle
            Return GetWindowRectangle(New IntPtr(Engine.Instance.GetMainWindowHandle()))
        End Function
    End Class
End Namespace
