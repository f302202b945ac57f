' Adds selection to tree nodes and keeps every ancestor of a selected node flagged, so a collapsed
' branch can show that it contains the selection. The type parameter lets Parent be typed as the
' concrete node class.
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Wpf

Namespace PowerPoint.CrossReferencing.ViewModels.Outline.Nodes
    Public MustInherit Class SelectableNode(Of T As SelectableNode(Of T))
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property IsSelectable As Boolean
        Private _isSelected As Boolean
        Private _isAncestorOfSelectedNode As Boolean
        Public ReadOnly Property Parent As T

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set
                If _isSelected = Value Then Return
                _isSelected = value
                NotifyPropertyChanged("IsSelected")
                ' Selecting or deselecting a node sets its parent's ancestor flag to the same
                ' value, and that setter carries the value further up.
                If Parent IsNot Nothing Then Parent.IsAncestorOfSelectedNode = Value

            End Set
        End Property

        Public Property IsAncestorOfSelectedNode As Boolean
            Get
                Return _isAncestorOfSelectedNode
            End Get
            Set
                ' Propagation stops as soon as an ancestor already holds the value, so a chain
                ' that is already flagged is not walked again.
                If _isAncestorOfSelectedNode = Value Then Return
                _isAncestorOfSelectedNode = value
                NotifyPropertyChanged("IsAncestorOfSelectedNode")
                If Parent IsNot Nothing Then Parent.IsAncestorOfSelectedNode = Value
            End Set
        End Property

        Private _selectCommand As ICommand = Nothing
        Public ReadOnly Property SelectCommand As ICommand
            Get
                ' Created once on first read and then reused; running it selects this node.
                If _selectCommand Is Nothing Then
                    _selectCommand = New ActionCommand(Sub(o) IsSelected = True, True, "PowerPoint Cross Referencing outline select node")
                End If
                Return _selectCommand
            End Get
        End Property

        Protected Sub New(parent As T, Optional isSelectable As Boolean = True)
            Me.Parent = parent
            Me.IsSelectable = isSelectable
        End Sub
    End Class
End Namespace
