' Limits a TextBox to integer text in the current UI culture. Typing accepts digits plus one
' leading negative sign, while pasting accepts digits and the culture's group separator. Typed
' characters, the space key and clipboard pastes are each filtered by their own handler.
Imports System.Globalization
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
Public Class TextBoxAcceptDelimitedIntegerInput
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
    If e.DataObject.GetDataPresent(GetType(System.[String])) Then
      Dim text As String = CStr(e.DataObject.GetData(GetType(System.[String])))

      ' Every character must be a digit or the group separator. With a comma separator, "1,234"
      ' pastes but "-5" or "1.5" are cancelled. An empty string passes, because All is true when
      ' there are no elements.
      If Not (text.ToCharArray().All(Function(character) Char.IsDigit(character) OrElse character =
                CultureInfo.CurrentUICulture.NumberFormat.NumberGroupSeparator)) Then
        e.CancelCommand()
      Else

      End If

    Else
      e.CancelCommand()
    End If
  End Sub

  Private Sub AssociatedObjectPreviewKeyDown(sender As Object, e As KeyEventArgs)
    If e.Key = Key.Space Then
      e.Handled = True
    End If
  End Sub

  Private Sub AssociatedObjectPreviewTextInput(sender As Object, e As TextCompositionEventArgs)
    ' A negative sign typed at caret position 0 is let through by returning before the digit
    ' check, unless the text already starts with one.
    If AssociatedObject.CaretIndex = 0 AndAlso e.Text = CultureInfo.CurrentUICulture.NumberFormat.NegativeSign AndAlso
       Not FirstCharacterOfTextBoxIsNegativeSign() Then
      Return
    End If

    If Not e.Text.ToCharArray().All(Function(character) Char.IsDigit(character)) Then
      e.Handled = True
    End If
  End Sub

  Private Function FirstCharacterOfTextBoxIsNegativeSign() As Boolean
    Return AssociatedObject.Text.Any() AndAlso
           AssociatedObject.Text.First() = CultureInfo.CurrentUICulture.NumberFormat.NegativeSign
  End Function

End Class
End Namespace
