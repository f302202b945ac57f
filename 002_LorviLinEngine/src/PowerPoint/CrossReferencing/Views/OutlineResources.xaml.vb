' Handles events for the outline resource templates. Key presses on tree items go to directional
' navigation for the selected node, and a double-click on another presentation's toggle opens that
' presentation.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports LorviLin.Common.Extensions

Namespace PowerPoint.CrossReferencing.Views
    Partial Public Class OutlineResources
        Private Sub TreeViewItem_OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
            Dim treeViewItem = DirectCast(sender, TreeViewItem)
            Dim treeView = treeViewItem.FindAncestor(Of System.Windows.Controls.TreeView)(True)
            ' The handler takes the tree's selected node, not the sender, because the tunneling
            ' preview event also fires on every ancestor item.
            Dim nodeViewModel = DirectCast(treeView.SelectedItem, ViewModels.Outline.NodeViewModel)
            DirectionalNavigationHelper.HandleKey(nodeViewModel, e)
        End Sub

        Private Sub ToggleButton_OnPreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
            Dim buttonTapped = DirectCast(sender, ToggleButton)
            Dim otherPresentationViewModel = TryCast(buttonTapped.DataContext, ViewModels.Outline.Nodes.OtherPresentationViewModel)

            If otherPresentationViewModel Is Nothing Then Return

            otherPresentationViewModel.DisplayPresentationCommand.Execute(Nothing)

            ' Marking the event handled stops further routing of the double-click.
            e.Handled = True
        End Sub
    End Class
End Namespace
