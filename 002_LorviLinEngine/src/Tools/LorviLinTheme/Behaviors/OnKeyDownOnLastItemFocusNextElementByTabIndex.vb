' Lets the Down arrow leave the attached ListView when the selection is already on the last item,
' sending keyboard focus to the next element in tab order.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class OnKeyDownOnLastItemFocusNextElementByTabIndex
        Inherits Behavior(Of ListView)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.PreviewKeyDown, AddressOf HandleKeyDown
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.PreviewKeyDown, AddressOf HandleKeyDown
        End Sub

        Private Sub HandleKeyDown(sender As Object, e As KeyEventArgs)
            ' With 5 items, SelectedIndex 4 meets 4 >= 4. An empty list has a SelectedIndex of -1
            ' and a Count - 1 of -1, so Down there also moves focus on.
            If AssociatedObject.SelectedIndex >= AssociatedObject.Items.Count - 1 AndAlso e.Key = Key.Down Then
                If TryFocusNextElement() Then
                    e.Handled = True
                End If
            End If
        End Sub

        Private Shared Function TryFocusNextElement() As Boolean
            Dim request = New TraversalRequest(FocusNavigationDirection.Next)
            ' Wrapped lets the traversal continue from the start of the scope when the focused
            ' element is the last stop.
            request.Wrapped = True

            ' Gets keyboard focused element
            Dim current = TryCast(Keyboard.FocusedElement, UIElement)
            If current Is Nothing Then
                Return False
            End If

            current.MoveFocus(request)
            ' Reports success once a focused element exists, whatever MoveFocus itself returned,
            ' so the key is then marked handled.
            Return True
        End Function
    End Class
End Namespace
