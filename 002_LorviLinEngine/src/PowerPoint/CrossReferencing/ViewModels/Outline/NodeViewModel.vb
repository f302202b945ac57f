' Base class for every outline node: it holds the node's display name, qualifier and children, and
' it keeps expansion and selection in a shared OutlineInfo, keyed by NodeIdentifier, instead of in
' the node.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes

Namespace PowerPoint.CrossReferencing.ViewModels.Outline
    Public MustInherit Class NodeViewModel
        Inherits SelectableNode(Of NodeViewModel)

        Public ReadOnly NodeIdentifier As NodeIdentifier
        Protected ReadOnly OutlineInfo As OutlineInfo

        ''' <summary>
        ''' Stored in OutlineInfo rather than in a field, so a freshly built node with an equal
        ''' identifier comes back expanded.
        ''' </summary>
        Public Overloads Property IsExpanded As Boolean
            Get
                Return OutlineInfo.IsExpanded(NodeIdentifier)
            End Get
            Set
                OutlineInfo.UpdateExpanded(NodeIdentifier, Value)
                NotifyPropertiesChanged("IsExpanded")
            End Set
        End Property

        Public ReadOnly Property Name As String
        Public Property QualifierBeforeName As String
        Public Property Children As IReadOnlyList(Of NodeViewModel)

        Protected Sub New(name As String, parent As NodeViewModel, outlineInfo As OutlineInfo, nodeIdentifier As NodeIdentifier, isSelectable As Boolean)
            MyBase.New(parent, isSelectable)
            Me.Name = name
            Me.QualifierBeforeName = QualifierBeforeName
            Me.OutlineInfo = outlineInfo
            Me.NodeIdentifier = nodeIdentifier
            ' Restores selection when the tree is rebuilt. A node without an identifier is never
            ' selected here, and setting IsSelected also marks its parent chain as ancestors.
            Me.IsSelected = Me.NodeIdentifier IsNot Nothing AndAlso Me.NodeIdentifier.Equals(Me.OutlineInfo.SelectedNodeIdentifier)
        End Sub

    End Class

End Namespace
