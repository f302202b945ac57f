' A behavior for a RichTextBox that passes keyboard focus on to the last TextBox found inside it,
' with the caret at the end of its text. It acts only when the rich text box itself receives
' focus.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports LorviLin.Common.Extensions

Namespace Tools.UI.WPF.RichTextBoxes

    Public Class OnClickFocusLastInnerTextbox
        Inherits Behavior(Of RichTextBox)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.GotFocus, AddressOf OnGotFocusForwardKeyboardFocusToChild
        End Sub

        Private Sub OnGotFocusForwardKeyboardFocusToChild(sender As Object, e As RoutedEventArgs)
            ' GotFocus bubbles, so focus landing on an inner TextBox also arrives here. Checking
            ' OriginalSource ignores those events, which also stops the focus forwarded below from
            ' re-entering.
            If Not ReferenceEquals(AssociatedObject, e.OriginalSource) Then Return
            ForwardFocus()
        End Sub

        Private Sub ForwardFocus()
            Dim blocks = AssociatedObject.FindVisualChildren(Of TextBox)().ToList()
            If Not blocks.Any Then Return
            Dim last = blocks.Last()
            ' An empty selection at the text's length puts the caret after the last character.
            last.Select(last.Text.Length, 0)
            last.Focus()
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.GotFocus, AddressOf OnGotFocusForwardKeyboardFocusToChild
        End Sub

    End Class

End Namespace
