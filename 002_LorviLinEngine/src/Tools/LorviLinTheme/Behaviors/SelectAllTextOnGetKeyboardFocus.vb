' Selects all text of a TextBox whenever it receives keyboard focus, optionally after a short
' delay.
Imports System.Threading.Tasks
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Extensions.TaskExtensions2

Namespace Tools.LorviLinTheme.Behaviors
Public Class SelectAllTextOnGetKeyboardFocus
  Inherits Behavior(Of TextBox)

  Public Property WithDelayBeforeSelectAll As Boolean

  Protected Overrides Sub OnAttached()
    AddHandler AssociatedObject.GotKeyboardFocus, AddressOf OnGetKeyboardFocus
  End Sub

  Protected Overrides Sub OnDetaching()
    RemoveHandler AssociatedObject.GotKeyboardFocus, AddressOf OnGetKeyboardFocus
  End Sub

  Private Sub OnGetKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
    ' The focus event is routed, so this check keeps only the cases where the TextBox itself holds
    ' keyboard focus.
    If AssociatedObject.IsKeyboardFocused Then
      ' The handler does not await this task. With the delay enabled, the select-all runs about
      ' 100 ms later, after the focus change has been processed.
      ExecuteSelectAllAsync().FireAndForget(Nothing)
    End If
  End Sub

  Private Async Function ExecuteSelectAllAsync() As Task
    If WithDelayBeforeSelectAll Then
      Await Task.Delay(100)
    End If
    AssociatedObject.SelectAll()
  End Function

End Class
End Namespace
