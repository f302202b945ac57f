' Three parameterless commands for custom window chrome take the Window as their command parameter
' and maximize or restore it, minimize it, or close it. Any parameter that is not a Window is
' ignored. Each passes handleExceptions:=False, so ActionCommand logs and rethrows errors instead
' of reporting them.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.TemplateWindowStyle.StyleableWindow
Public Class WindowMaximizeCommand
    Inherits ActionCommand
    Public Sub New()
        MyBase.New(AddressOf MaximizeWindow, handleExceptions:=False)
    End Sub

    Private Shared Sub MaximizeWindow(parameter As Object)
        Dim w = TryCast(parameter, System.Windows.Window)
        If w Is Nothing Then Return
        ' Toggles the state: a maximized window returns to Normal, and any other state, Minimized
        ' included, becomes Maximized.
        w.WindowState = If(w.WindowState = System.Windows.WindowState.Maximized, System.Windows.WindowState.Normal, System.Windows.WindowState.Maximized)
    End Sub
End Class

Public Class WindowMinimizeCommand
    Inherits ActionCommand
    Public Sub New()
        MyBase.New(AddressOf MinimizeWindow, handleExceptions:=False)
    End Sub

    Private Shared Sub MinimizeWindow(parameter As Object)
        Dim w = TryCast(parameter, System.Windows.Window)
        If w Is Nothing Then Return
        w.WindowState = System.Windows.WindowState.Minimized
    End Sub
End Class

Public Class WindowCloseCommand
    Inherits ActionCommand
    Public Sub New()
        MyBase.New(AddressOf CloseWindow, handleExceptions:=False)
    End Sub

    Private Shared Sub CloseWindow(parameter As Object)
        Dim w = TryCast(parameter, System.Windows.Window)
        If w Is Nothing Then Return
        Dim dataContext = w.DataContext
        ' When the DataContext implements IClosingWindow, closing is handed to it and w.Close is
        ' not called here.
        Dim windowVM = TryCast(dataContext, IClosingWindow)
        If windowVM IsNot Nothing Then
            windowVM.Close()
            Return
        End If
        w.Close()
    End Sub
End Class
End Namespace
