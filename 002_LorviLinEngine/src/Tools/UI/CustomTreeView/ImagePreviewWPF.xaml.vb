' Code-behind for the WPF preview content, in which every handler only raises CloseRequest. A
' click, the pointer entering or leaving, loss of focus or keyboard focus, or loss of mouse
' capture each asks the owner to close the preview. The event carries no data, and the subscriber
' decides what closing means.
Namespace Tools.UI.CustomTreeView
''' <summary>
''' Logique d'interaction pour ImagePreviewWPF.xaml
''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)> _
Partial Public Class ImagePreviewWPF

    ''' <summary>
    ''' Declared as System.Action, so handlers take no arguments.
    ''' </summary>
    Public Event CloseRequest As System.Action

    Private Sub Template_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.MouseLeftButtonDown
        RaiseEvent CloseRequest()
    End Sub

    Private Sub Template_Leave(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.MouseLeave
        RaiseEvent CloseRequest()
    End Sub

    Private Sub Template_Enter(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.MouseEnter
        ' Even moving the pointer onto the preview raises CloseRequest, so the preview cannot stay
        ' open under the mouse.
        RaiseEvent CloseRequest()
    End Sub

    Private Sub Template_kFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.PreviewLostKeyboardFocus
        RaiseEvent CloseRequest()
    End Sub

    Private Sub Template_Focus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.LostFocus
        RaiseEvent CloseRequest()
    End Sub

    Private Sub UserControl_LostKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Me.LostKeyboardFocus
        RaiseEvent CloseRequest()
    End Sub

    Private Sub UserControl_LostMouseCapture(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.LostMouseCapture
        RaiseEvent CloseRequest()
    End Sub
End Class
End Namespace
