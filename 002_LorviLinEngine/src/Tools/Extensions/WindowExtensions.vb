' Helpers for WPF windows that change Win32 style bits, set a native owner, position and size
' windows on a screen's working area, check resize steps against the window's bounds, and show
' modal dialogs. Each dialog path first sets the native owner through SetOwner and then runs
' ShowDialog inside StatsMouseHook.ExecutionWithoutTracking. The "Safer" variants first call
' UserDialog.ThrowIfRunningFromTests, and only then follow that path.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Statistics.Tracking

Namespace Tools.Extensions
    Public Module WindowExtensions

        ''' <summary>
        ''' GWL_STYLE is the Win32 style index; the two masks are the standard maximize and minimize
        ''' button bits of that style.
        ''' </summary>
        Private Const GWL_STYLE As Integer = -16, WS_MAXIMIZEBOX As Integer = 65536, WS_MINIMIZEBOX As Integer = 131072

        <DllImport("user32.dll")>
        Private Function GetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Private Function SetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer, ByVal value As Integer) As Integer
        End Function

        <Runtime.CompilerServices.Extension>
        Friend Sub HideMinimizeAndMaximizeButtons(window As Window)
            Dim hwnd As IntPtr = window.GetWindowHandle()
            Dim value As Integer = GetWindowLong(hwnd, GWL_STYLE)
            ' Reads the style, then writes it back, so only the two button bits are cleared and
            ' every other style bit is kept.
            SetWindowLong(hwnd, GWL_STYLE, (value And Not WS_MAXIMIZEBOX) And Not WS_MINIMIZEBOX)
        End Sub

        <Runtime.CompilerServices.Extension>
        Friend Sub SetOwner(window As Window, ownerHandler As IntPtr)
            ' Setting the owner through WindowInteropHelper takes a raw handle, so the owner can
            ' be a native window such as the engine's main window.
            Dim wih As WindowInteropHelper = New WindowInteropHelper(window)
            wih.Owner = ownerHandler
        End Sub

        <Runtime.CompilerServices.Extension>
        Friend Sub CenterWindowVerticallyOnScreen(window As Window)
            ' Only Top is recomputed here, and Left stays as it was.
            CenterWindowOnScreen(window, WpfScreen.GetScreenFrom(window), True, False)
        End Sub

        <Runtime.CompilerServices.Extension>
        Public Sub CenterWindowOnScreen(window As Window, screen As IWpfScreen)
            CenterWindowOnScreen(window, screen, True, True)
        End Sub

        Private Sub CenterWindowOnScreen(window As Window, screen As IWpfScreen, centerVertically As Boolean, centerHorizontaly As Boolean)
            Dim area As Windows.Rect = screen.GetScaledWorkingArea()
            ' Example: a working area at Y 0 with Height 1040 and a window Height of 400 gives Top
            ' = 0 + 520 - 200 = 320.
            If centerVertically Then window.Top = area.Y + area.Height / 2.0 - window.Height / 2.0
            If centerHorizontaly Then window.Left = area.X + area.Width / 2.0 - window.Width / 2.0
        End Sub

        <Runtime.CompilerServices.Extension>
        Friend Sub FitSizeToRectangle(window As Window, rectangle As RectangleF)
            ' The RectangleF values are copied as they are, with no scaling applied.
            window.Left = rectangle.Left
            window.Top = rectangle.Top
            window.Width = rectangle.Width
            window.Height = rectangle.Height
        End Sub

        <Runtime.CompilerServices.Extension>
        Public Function SafeWidthChange(window As Window, change As Double, Optional positive As Boolean = True) As Double

            Dim potentialSize As Double = If(positive,
                                             window.Width + change,
                                             window.Width - change)

            ' The step is all or nothing: 0 is returned instead of a clamped value, and a size
            ' exactly equal to a bound is also refused. Example: Width 500, MinWidth 300, change
            ' 250 with positive False gives 250, which is ≤ 300, so the result is 0.
            If (potentialSize <= window.MinWidth OrElse potentialSize >= window.MaxWidth) OrElse potentialSize < 0 Then
                Return 0
            Else
                Return change
            End If
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function SafeHeightChange(window As Window, change As Double, Optional positive As Boolean = True) As Double

            Dim potentialSize As Double = If(positive,
                                             window.Height + change,
                                             window.Height - change)

            ' Same rule as the width check, applied to MinHeight and MaxHeight.
            If (potentialSize <= window.MinHeight OrElse potentialSize >= window.MaxHeight) OrElse potentialSize < 0 Then
                Return 0
            Else
                Return change
            End If
        End Function

        '/!\ Synchronous (see its backing method)
        <Runtime.CompilerServices.Extension>
        Friend Function SaferShowDialogWithOwner(window As Window, engineInstance As IEngine, Optional exceptionTextIfRunningFromTests As String = Nothing) As Boolean?
            ' The check runs before any owner is set, and it falls back to a default message when
            ' no text is given.
            UserDialog.ThrowIfRunningFromTests(If(exceptionTextIfRunningFromTests,
                                                  "Trying to show a window from tests"))

            Return ShowDialogWithOwner(window, engineInstance)
        End Function

        '/!\ Synchronous (ShowDialog)
        <Runtime.CompilerServices.Extension>
        Friend Function ShowDialogWithOwner(window As Window, engineInstance As IEngine) As Boolean?

            ' Returns Nothing, the same value a dialog closed without a result gives, so callers
            ' can't tell the two cases apart.
            If EnvironmentDetector.IsRunningFromPreviewPane Then
                Log.Warning("Running from preview pane - window not shown")
                Return Nothing
            End If

            ' The engine returns its main window handle as a number, and it is wrapped into an
            ' IntPtr here.
            Dim mainHWndHandler As IntPtr = New IntPtr(engineInstance.GetMainWindowHandle())
            SetOwner(window, mainHWndHandler)

            Dim result As Boolean? = Nothing
            ' ShowDialog blocks until the window closes. The lambda captures result, and mouse
            ' tracking is suspended for the whole modal loop.
            StatsMouseHook.ExecutionWithoutTracking(Sub() result = window.ShowDialog())

            Return result
        End Function

        <Runtime.CompilerServices.Extension>
        Friend Function SaferShowDialogWithOwner(window As Window) As Boolean?
            Return SaferShowDialogWithOwner(window, Engine.Instance)
        End Function
        <Runtime.CompilerServices.Extension>
        Friend Function ShowDialogWithOwner(window As Window, parent As Window) As Boolean?
            ' This overload has no preview-pane check and no test check. It takes the owner handle
            ' from the parent window.
            Dim mainHWndHandler As IntPtr = parent.GetWindowHandle()
            SetOwner(window, mainHWndHandler)

            Dim result As Boolean? = Nothing
            StatsMouseHook.ExecutionWithoutTracking(Sub() result = window.ShowDialog())

            Return result
        End Function
    End Module
End Namespace
