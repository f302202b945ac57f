' Base for themed windows: it hides the minimize and maximize buttons, centres the window,
' recentres it on the primary screen when BestAppearanceBugDetector.MayHaveBug holds, closes it on
' Escape and, unless a subclass opts out, hooks the native window procedure.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.LorviLinTheme.Windows
Public Class WpfWindow
    Inherits WindowBase

    Protected Sub New(withMaximizationHook As Boolean)
        Me.HideMinimizeAndMaximizeButtons()
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        AddHandler Loaded, AddressOf MoveToPrimaryScreenIfNeeded

        If withMaximizationHook Then
            ' SourceInitialized is the first point where the window has a native handle to hook.
            AddHandler SourceInitialized, AddressOf AddMaximizationHook
        End If
    End Sub

    Public Sub New()
        ' The public constructor always installs the hook; only subclasses can pass False.
        Me.New(True)
    End Sub

    Private Sub AddMaximizationHook(sender As Object, e As System.EventArgs)
        Dim hwnd As IntPtr = Me.GetWindowHandle
        HwndSource.FromHwnd(hwnd).AddHook(New HwndSourceHook(AddressOf NativeAPI.WindowProc))
    End Sub

    Protected Sub MoveToPrimaryScreenIfNeeded(sender As Object, e As RoutedEventArgs)
        If BestAppearanceBugDetector.MayHaveBug Then
            WindowStartupLocation = WindowStartupLocation.Manual
            Me.CenterWindowOnScreen(WpfScreen.Primary)
        End If
    End Sub

    Protected Overridable Sub PreviewKeyDownHandler(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Marking Handled in the preview stage keeps Escape from reaching controls inside the
        ' window.
        If e.Key = Key.Escape Then
            e.Handled = True
            Close
        End If
    End Sub

End Class
End Namespace
