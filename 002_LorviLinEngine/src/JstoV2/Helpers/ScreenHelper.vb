' Finds the screen holding the engine's main window and reports that screen's scaling pair.
Imports LorviLin.Common.Wpf

Namespace JstoV2.Helpers
    Public Class ScreenHelper
        Private Shared Function GetMainWindowScreen() As WpfScreen
            ' The main window's raw handle value is wrapped in an IntPtr to look up its screen.
            Return WpfScreen.GetScreenFrom(New IntPtr(Engine.Instance.GetMainWindowHandle()))
        End Function

        Public Shared Function GetScreenScalingFromMainWindow() As (Double, Double)
            Return GetMainWindowScreen.GetScaling()
        End Function
    End Class
End Namespace
