' Records the caret position of a TextBox on every selection change and focus gain. The position
' is stored on the TextBox through an attached property.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
Public Class TrackCursorPosition
  Inherits Behavior(Of TextBox)

  Protected Overrides Sub OnAttached()
    AddHandler AssociatedObject.SelectionChanged, AddressOf RetainCursorPosition
    AddHandler AssociatedObject.GotFocus, AddressOf RetainCursorPosition
  End Sub

  Protected Overrides Sub OnDetaching()
    RemoveHandler AssociatedObject.SelectionChanged, AddressOf RetainCursorPosition
    RemoveHandler AssociatedObject.GotFocus, AddressOf RetainCursorPosition
  End Sub

  Private Sub RetainCursorPosition(sender As Object, e As RoutedEventArgs)
    ' Uses the end of the selection: start 3 with length 4 stores 7. With no selection, this is
    ' just the caret index.
    Dim cursorPosition As Integer = AssociatedObject.SelectionStart + AssociatedObject.SelectionLength
    TextBoxBaseAttachedProperties.SetLastKnownCursorPosition(AssociatedObject, cursorPosition)
  End Sub
End Class
End Namespace
