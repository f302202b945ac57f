' Refreshes the attached Selector's item view on every selection change, so item templates and
' bindings that depend on which item is selected are evaluated again.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class RefreshListOnSelectedItemChanges
        Inherits Behavior(Of Selector)

        Protected Overrides Sub OnAttached()
            AddHandler AssociatedObject.SelectionChanged, AddressOf OnSelectionChanged
        End Sub

        Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
            AssociatedObject.Items.Refresh()
        End Sub

        Protected Overrides Sub OnDetaching()
            RemoveHandler AssociatedObject.SelectionChanged, AddressOf OnSelectionChanged
        End Sub
    End Class
End Namespace
