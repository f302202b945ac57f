' Highlights a node of the attached TreeView whenever the bound HighlightedNodePath changes,
' handing the new path and the tree to HighlightTreeViewNode.
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Wpf.TreeviewHelper
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity

Namespace Tools.LorviLinTheme.Behaviors
    Public Class TreeViewNodeHighlightBehavior
        Inherits Behavior(Of TreeView)

        Public Shared ReadOnly HighlightedNodePathProperty As DependencyProperty = DependencyProperty.Register(NameOf(HighlightedNodePath), GetType(NodePath), GetType(TreeViewNodeHighlightBehavior), New PropertyMetadata(Nothing, AddressOf OnFocus))

        ''' <summary>
        ''' Runs only when the property value changes, so assigning a path equal to the current one
        ''' does not highlight again. It does nothing before the behavior is attached, when
        ''' AssociatedObject is Nothing, or when the new value is Nothing.
        ''' </summary>
        Private Shared Sub OnFocus(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim currentBehavior As TreeViewNodeHighlightBehavior = TryCast(d, TreeViewNodeHighlightBehavior)
            Dim tree As TreeView = currentBehavior.AssociatedObject
            If tree Is Nothing Then
                Exit Sub
            End If
            Dim path = TryCast(e.NewValue, NodePath)
            If path Is Nothing Then
                Exit Sub
            End If

            HighlightTreeViewNode(path, tree)
        End Sub

        Public Property HighlightedNodePath() As NodePath
            Get
                Return DirectCast(GetValue(HighlightedNodePathProperty), NodePath)
            End Get
            Set(ByVal value As NodePath)
                SetValue(HighlightedNodePathProperty, value)
            End Set
        End Property
    End Class
End Namespace
