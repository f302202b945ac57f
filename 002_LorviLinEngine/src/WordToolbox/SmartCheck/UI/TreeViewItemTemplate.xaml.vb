' Event handlers for the tree item template that let a user apply a warning's fix either by
' pressing Enter on a tree item or through a button inside the item. Both paths reach the item's
' header view model and call its Fix with its own FixParameter.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Extensions
Imports System.Windows.Input

Namespace WordToolbox.SmartCheck.UI
Public Class TreeViewItemTemplate
    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim tvi = DirectCast(sender, TreeViewItem)
        If tvi.Header IsNot Nothing AndAlso TypeOf tvi.Header Is IFixable Then
            If e.Key = (Key.Enter) Then
                Dim fixible = DirectCast(tvi.Header, IFixable)
                If fixible.IsFixButtonEnabled Then
                    fixible.Fix((fixible.FixParameter))
                End If
            End If
        End If
    End Sub

    Private Sub Fix(sender As Object, e As Object)
        ' Walks up from the clicked element to the ContentPresenter whose templated parent is the
        ' TreeViewItem holding the warning.
        Dim cc = DirectCast(sender, DependencyObject).FindAncestor(Of ContentPresenter)(True)
        If cc IsNot Nothing AndAlso cc.TemplatedParent IsNot Nothing AndAlso TypeOf cc.TemplatedParent Is TreeViewItem Then
            Dim tvi = DirectCast(cc.TemplatedParent, TreeViewItem)
            If tvi.Header IsNot Nothing AndAlso TypeOf tvi.Header Is WarningViewModel Then
                Dim warning = DirectCast(tvi.Header, WarningViewModel)
                warning.Fix((warning.FixParameter))
            End If
        End If
    End Sub
End Class
End Namespace
