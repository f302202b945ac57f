' When the attached Window is initialized, makes the currently active window its owner and resizes
' it to that window's rectangle. The rectangle comes from an IWindowRectangleService resolved from
' the Ninject kernel at that moment, so the service must be registered before any such window is
' created.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Activation.UI
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports System.Windows
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class OnInitializedFitToActiveWindow
        Inherits Behavior(Of Window)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.Initialized, AddressOf FitToActiveWindow
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.Initialized, AddressOf FitToActiveWindow
        End Sub

        Private Sub FitToActiveWindow(sender As Object, e As EventArgs)
            Dim activeWindowHandle As IntPtr = LorviLinWindow.GetActiveWindowHandle()
            AssociatedObject.SetOwner(activeWindowHandle)
            Dim fitRect = NinjectKernel.Get(Of IWindowRectangleService)().GetWindowRectangle(activeWindowHandle)
            AssociatedObject.FitSizeToRectangle(fitRect)
        End Sub
    End Class
End Namespace
