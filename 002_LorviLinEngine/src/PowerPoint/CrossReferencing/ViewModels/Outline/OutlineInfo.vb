' Shared state for one outline: the set of expanded node identifiers and the identifier of the
' last selected node, recorded from the outline's SelectionChanged event. Nodes look these up by
' identifier, so the state outlives any single node object.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes

Namespace PowerPoint.CrossReferencing.ViewModels.Outline
    Public Class OutlineInfo
        Private ReadOnly _outline As OutlineViewModel
        Private ReadOnly _expandedNodeIdentifiers As ISet(Of NodeIdentifier) = New HashSet(Of NodeIdentifier)

        Public Property SelectedNodeIdentifier As NodeIdentifier

        Public Sub New(outline As OutlineViewModel)
            _outline = outline
            AddHandler _outline.SelectionChanged, AddressOf RecordSelectedNodeIdentifier

        End Sub

        Private Sub RecordSelectedNodeIdentifier(node As NodeViewModel)
            SelectedNodeIdentifier = node.NodeIdentifier
        End Sub

        Public Function IsExpanded(nodeIdentifier As NodeIdentifier) As Boolean
            Return _expandedNodeIdentifiers.Contains(nodeIdentifier)
        End Function

        Public Sub UpdateExpanded(nodeIdentifier As NodeIdentifier, value As Boolean)
            ' Adding an identifier that is already present, or removing one that is absent,
            ' changes nothing, so repeated updates are harmless.
            If value = True Then
                _expandedNodeIdentifiers.Add(nodeIdentifier)
            Else
                _expandedNodeIdentifiers.Remove(nodeIdentifier)
            End If
        End Sub

    End Class


End Namespace
