Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline

Namespace PowerPoint.CrossReferencing.Views
    ''' <summary>
    ''' Arrow keys in the outline: up and down move to the previous or next node shown, left folds
    ''' the node or goes to its parent, right unfolds it or goes to its first child. Nodes that
    ''' cannot be selected are passed over.
    ''' </summary>
    Public NotInheritable Class DirectionalNavigationHelper
        Private Sub New()
        End Sub

        Public Shared Sub HandleKey(node As NodeViewModel, e As KeyEventArgs)
            If node Is Nothing Then Return
            Dim target As NodeViewModel = Nothing
            Select Case e.Key
                Case Key.Left
                    If node.IsExpanded AndAlso HasChildren(node) Then
                        node.IsExpanded = False
                        e.Handled = True
                        Return
                    End If
                    target = If(node.Parent IsNot Nothing AndAlso node.Parent.IsSelectable, node.Parent, Nothing)
                Case Key.Right
                    If Not HasChildren(node) Then Return
                    If Not node.IsExpanded Then
                        node.IsExpanded = True
                        e.Handled = True
                        Return
                    End If
                    target = node.Children.FirstOrDefault(Function(child) child.IsSelectable)
                Case Key.Up, Key.Down
                    Dim shown = ShownNodes(TopOf(node)).Where(Function(n) n.IsSelectable).ToList()
                    Dim index = shown.IndexOf(node) + If(e.Key = Key.Up, -1, 1)
                    If index >= 0 AndAlso index < shown.Count Then target = shown(index)
                Case Else
                    Return
            End Select
            If target Is Nothing Then Return
            node.IsSelected = False
            target.IsSelected = True
            e.Handled = True
        End Sub

        Private Shared Function HasChildren(node As NodeViewModel) As Boolean
            Return node.Children IsNot Nothing AndAlso node.Children.Count > 0
        End Function

        Private Shared Function TopOf(node As NodeViewModel) As NodeViewModel
            While node.Parent IsNot Nothing
                node = node.Parent
            End While
            Return node
        End Function

        ''' <summary>The node and, under each unfolded node, its children, in the order shown.</summary>
        Private Shared Iterator Function ShownNodes(node As NodeViewModel) As IEnumerable(Of NodeViewModel)
            Yield node
            If Not (node.IsExpanded OrElse node.Parent Is Nothing) OrElse Not HasChildren(node) Then Return
            For Each child In node.Children
                For Each shown In ShownNodes(child)
                    Yield shown
                Next
            Next
        End Function
    End Class
End Namespace
