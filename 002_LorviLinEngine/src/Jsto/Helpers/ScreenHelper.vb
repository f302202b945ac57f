' Finds screens and their scaling through WpfScreen, locating the main window from the engine's
' window handle. Scaling comes back as a pair. Only the pair's first item is compared with each
' screen's scale factor when choosing a matching screen.
Imports LorviLin.Common.Wpf

Namespace Jsto.Helpers
Public Class ScreenHelper

    Private Shared Function GetMainWindowScreen() As WpfScreen
        Dim handle = Engine.Instance.GetMainWindowHandle()
        Return WpfScreen.GetScreenFrom(New IntPtr(handle))
    End Function

    Public Shared Function GetScreenScalingFromHandle(handle As IntPtr) As (Double, Double)
        Dim screen = WpfScreen.GetScreenFrom(handle)
        Return screen.GetScaling()
    End Function

    Public Shared Function GetScreenWithSameScalingAsMainWindow() As WpfScreen
        Dim scalingFromMainWindow = GetScreenScalingFromMainWindow()

        ' Exact equality on boxed doubles; returns Nothing when no screen has that factor.
        Return WpfScreen.AllScreens().FirstOrDefault(Function(screen) Object.Equals(scalingFromMainWindow.Item1, screen.GetScaleFactor()))
    End Function

    Public Shared Function GetAllScaleFactors() As IEnumerable(Of Double)
        Return WpfScreen.AllScreens().Select(Function(screen) screen.GetScaleFactor())
    End Function

    Public Shared Function GetScreenScalingFromMainWindow() As (Double, Double)
        Return GetMainWindowScreen().GetScaling()
    End Function

End Class
End Namespace
