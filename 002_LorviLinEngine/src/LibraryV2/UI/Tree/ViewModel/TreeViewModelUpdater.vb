' Keeps the storage-unit tree view model in step with local cache changes. Callers first render
' expected additions and removals optimistically, marking new units as being synchronized. Each
' finished unit is later posted to a dataflow queue, added to the tree and unmarked. It then
' triggers either the refresh action or the requirement's failure callback. Leftover markers can
' be cleared in the background.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Tree
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports System.Threading.Tasks.Dataflow

Namespace LibraryV2.UI.Tree.ViewModel
Friend Class TreeViewModelUpdater
    Private ReadOnly _treeViewModel As ITreeViewModel
    Private ReadOnly _updateTreeWithResults As Action
    Private ReadOnly _treeUpdater As ActionBlock(Of (cachedStorageUnit As ICachedStorageUnit, requirementBeforeUpdatingTree As Requirement))

    Public Sub New(treeViewModel As ITreeViewModel, updateTreeWithResults As Action)
        _treeViewModel = treeViewModel
        _updateTreeWithResults = updateTreeWithResults
        ' With default options the ActionBlock handles queued units one at a time, in posting
        ' order, off the caller's thread.
        _treeUpdater = New ActionBlock(Of (cachedStorageUnit As ICachedStorageUnit, requirementBeforeUpdatingTree As Requirement))(AddressOf UpdateTree)
    End Sub

    Public Sub UpdateStorageUnitAndRefreshTree(toAdd As ICachedStorageUnit, requirementBeforeUpdatingTree As Requirement)
        _treeUpdater.Post((toAdd, requirementBeforeUpdatingTree))
    End Sub

    Private Sub UpdateTree(cachedStorageUnits As (cachedStorageUnit As ICachedStorageUnit, requirementBeforeUpdatingTree As Requirement))
        Try
            Dim cachedStorageUnit = cachedStorageUnits.cachedStorageUnit
            ' A null unit ends processing silently, and neither the requirement nor the refresh
            ' action is consulted.
            If cachedStorageUnit Is Nothing Then
                Exit Sub
            End If

            _treeViewModel.AddStorageUnits({cachedStorageUnit})
            _treeViewModel.UnmarkStorageUnitsHierarchyAsBeingSynchronized(cachedStorageUnits.cachedStorageUnit)

            ' The refresh runs only if the requirement holds when the unit is processed; otherwise
            ' the failure callback runs, after the unit is already in the tree.
            If Not cachedStorageUnits.requirementBeforeUpdatingTree.IsMet() Then
                cachedStorageUnits.requirementBeforeUpdatingTree.FailedCallback()
            Else
                _updateTreeWithResults.Invoke()
            End If
        Catch ex As Exception
            Log.Error("unexpected exception", ex)
        End Try
    End Sub

    Friend Sub OptimisticallyRenderTreeWithExpectedCacheChanges(toAdd As List(Of ICachedStorageUnit), toRemove As List(Of ICachedStorageUnit))
        Try
            ' Empty lists on both sides skip all work, including the root visibility refresh.
            If Not toRemove.Any() AndAlso Not toAdd.Any() Then Exit Sub

            _treeViewModel.RemoveStorageUnits(toRemove)
            _treeViewModel.MarkNewStorageUnitsHierarchyAsBeingSynchronized(toAdd)

            _treeViewModel.LibraryRootViewModels.ForEach(Sub(folder As FolderViewModel) folder.RefreshIsRootVisible())
        Catch ex As Exception
            Log.Error("unexpected exception", ex)
        End Try
    End Sub

    Public Sub CleanSynchronizationMarkersInTree()
        ' Clearing runs on the thread pool, and the call returns without waiting for it.
        Task.Run(Sub()
                     _treeViewModel.CleanSynchronizationMarkers()
                 End Sub).FireAndForget()
    End Sub
End Class
End Namespace
