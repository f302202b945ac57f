' Commits a text box's edit when Enter is pressed. It pushes the focused TextBox's Text binding to
' its source, then clears keyboard focus.
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Interactivity

Public Class TextBoxEnterKeyUpdateBehavior
    Inherits Behavior(Of TextBox)

    Protected Overrides Sub OnAttached()
        AddHandler AssociatedObject.KeyDown, AddressOf AssociatedObject_KeyDown
    End Sub

    Protected Overrides Sub OnDetaching()
        RemoveHandler AssociatedObject.KeyDown, AddressOf AssociatedObject_KeyDown
    End Sub

    Private Sub AssociatedObject_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter Then
            ' Uses whichever element has keyboard focus, not AssociatedObject, so nothing is
            ' pushed if focus is not on a TextBox.
            Dim textBox = TryCast(Keyboard.FocusedElement, TextBox)
            Dim bindingExpression As BindingExpression

            If textBox IsNot Nothing Then
                bindingExpression = textBox.GetBindingExpression(TextBox.TextProperty)

                If bindingExpression IsNot Nothing Then
                    bindingExpression.UpdateSource()
                End If
            End If

            ' Runs even when no binding was found, so Enter always clears focus.
            Keyboard.ClearFocus()
        End If
    End Sub
End Class
