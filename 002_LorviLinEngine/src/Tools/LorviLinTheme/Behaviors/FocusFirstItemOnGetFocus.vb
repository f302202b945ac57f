' When the ListView itself receives focus, immediately passes that focus to the first item
' container so keyboard navigation starts on an item.
Imports LorviLin.Common.Extensions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class FocusFirstItemOnGetFocus
        Inherits Behavior(Of ListView)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.GotFocus, AddressOf ShiftFocusToFirstItem
        End Sub

        Private Sub ShiftFocusToFirstItem(sender As Object, e As RoutedEventArgs)
            ' GotFocus bubbles up from item containers too. Only focus landing on the list itself
            ' is redirected, which also stops the item's own focus from re-entering this handler.
            If e.OriginalSource IsNot AssociatedObject Then Exit Sub
            If AssociatedObject.Items.Count = 0 Then Exit Sub
            Dim firstItem As ListViewItem = AssociatedObject.FindVisualChildren(Of ListViewItem).First()
            firstItem.Focus()
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.GotFocus, AddressOf ShiftFocusToFirstItem
        End Sub
    End Class
End Namespace
