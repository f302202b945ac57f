' Clears the attached ListView's selection whenever it loses focus, so no item stays selected once
' the user moves elsewhere.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class OnLostFocusLoseSelection
        Inherits Behavior(Of ListView)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.LostFocus, AddressOf RemoveSelection
        End Sub

        Private Sub RemoveSelection(sender As Object, e As RoutedEventArgs)
            ' -1 is the Selector value meaning no item is selected.
            AssociatedObject.SelectedIndex = -1
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.LostFocus, AddressOf RemoveSelection
        End Sub
    End Class
End Namespace
