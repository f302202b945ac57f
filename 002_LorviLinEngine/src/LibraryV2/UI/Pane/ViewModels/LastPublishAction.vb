Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Tree

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' Remembers what an admin action (publish, rename, delete) touched, so that once the pane's
    ''' results are refreshed, the tree node and the item it concerns are selected again.
    ''' </summary>
    Friend Module LastPublishAction
        Private _nodePath As StructuredPath
        Private _expandNode As Boolean
        Private _storedItemId As String

        ''' <summary>
        ''' True when no action waits for the next refresh.
        ''' </summary>
        Public ReadOnly Property NoAdminActionPending As Boolean
            Get
                Return _nodePath Is Nothing AndAlso _storedItemId Is Nothing
            End Get
        End Property

        Public Sub RecordActionOnItem(storedItemId As String, storageUnitPath As StructuredPath, expandNode As Boolean)
            RecordNodeToBeSelectedAfterAction(storageUnitPath, expandNode)
            _storedItemId = storedItemId
        End Sub

        Public Sub RecordNodeToBeSelectedAfterAction(nodePath As StructuredPath, expandNode As Boolean)
            _nodePath = nodePath
            _expandNode = expandNode
        End Sub

        ''' <summary>
        ''' Selects the recorded node once the tree holds it; until then the record is kept.
        ''' </summary>
        Public Sub EvaluateNodeSelection(treeViewModel As ITreeViewModel)
            If _nodePath Is Nothing Then Return
            Dim node = treeViewModel.GetTreeNode(_nodePath)
            If node Is Nothing Then Return
            If _expandNode Then node.IsExpanded = True
            treeViewModel.SelectedItem = node
            _nodePath = Nothing
        End Sub

        ''' <summary>
        ''' Selects the recorded item among the results once they hold it.
        ''' </summary>
        Public Sub SelectItemViewModelIfNeeded(results As IEnumerable(Of ItemViewModel))
            If _storedItemId Is Nothing OrElse results Is Nothing Then Return
            Dim item = results.FirstOrDefault(Function(result) result.CachedItem.StoredItem.Id = _storedItemId)
            If item Is Nothing Then Return
            item.IsSelected = True
            _storedItemId = Nothing
        End Sub
    End Module
End Namespace
