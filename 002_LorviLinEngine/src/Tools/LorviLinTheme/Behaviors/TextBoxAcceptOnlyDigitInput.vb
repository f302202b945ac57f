' Restricts a TextBox to digit characters. It filters typed text, blocks the space key, and
' cancels pastes that are not text or are not all digits.
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
Public Class TextBoxAcceptOnlyDigitInput
  Inherits Behavior(Of TextBox)

  Protected Overrides Sub OnAttached()
    MyBase.OnAttached()
    AddHandler AssociatedObject.PreviewTextInput, AddressOf AssociatedObjectPreviewTextInput
    AddHandler AssociatedObject.PreviewKeyDown, AddressOf AssociatedObjectPreviewKeyDown
    DataObject.AddPastingHandler(AssociatedObject, AddressOf Pasting)
  End Sub

  Protected Overrides Sub OnDetaching()
    MyBase.OnDetaching()
    RemoveHandler AssociatedObject.PreviewTextInput, AddressOf AssociatedObjectPreviewTextInput
    RemoveHandler AssociatedObject.PreviewKeyDown, AddressOf AssociatedObjectPreviewKeyDown
    DataObject.RemovePastingHandler(AssociatedObject, AddressOf Pasting)
  End Sub

  Private Sub Pasting(sender As Object, e As DataObjectPastingEventArgs)
    ' Non-text clipboard data is cancelled outright. Text is allowed only when every character is
    ' a digit, so "123" pastes, "12a" does not, and an empty string does.
    If e.DataObject.GetDataPresent(GetType(System.[String])) Then
      Dim text As String = CStr(e.DataObject.GetData(GetType(System.[String])))

      If Not text.ToCharArray().All(Function(character) Char.IsDigit(character)) Then
        e.CancelCommand()
      Else

      End If

    Else
      e.CancelCommand()
    End If
  End Sub

  Private Sub AssociatedObjectPreviewKeyDown(sender As Object, e As KeyEventArgs)
    ' Space is stopped here at key level, in addition to the digit check on composed text.
    If e.Key = Key.Space Then
      e.Handled = True
    End If
  End Sub

  Private Sub AssociatedObjectPreviewTextInput(sender As Object, e As TextCompositionEventArgs)
    ' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
    If Not e.Text.ToCharArray().All(Function(character) Char.IsDigit(character)) Then
      e.Handled = True
    End If
  End Sub

End Class
End Namespace
