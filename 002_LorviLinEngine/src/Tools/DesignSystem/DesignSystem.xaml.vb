Imports System.Windows
Imports System.Windows.Controls

Namespace Tools.DesignSystem
Public Class DesignSystem

    Private Sub TestDpi_OnClick(sender As Object, e As RoutedEventArgs)
        ' Global resolves from the root namespace, not the enclosing LorviLin.Engine.Tools.
        Global.LorviLin.Engine.PowerPoint.Integrator.TestDpi.TestDpiBox.ShowAllWindows()
    End Sub
End Class
End Namespace
