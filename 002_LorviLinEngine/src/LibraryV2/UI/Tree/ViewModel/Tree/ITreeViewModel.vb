' The library tree view model. It exposes folder view models for the library roots, the current
' results filter, and the selected and highlighted nodes with a selection event. Its operations
' set roots, add or remove cached storage units, apply a filter, and highlight or look up a node
' by distant path. It can also mark and unmark unit hierarchies as being synchronized.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Filters
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder

Namespace LibraryV2.UI.Tree.ViewModel.Tree
    Public Interface ITreeViewModel

        ReadOnly Property LibraryRootViewModels As IEnumerable(Of FolderViewModel)

        ReadOnly Property CurrentFilter As IResultsFilter

        Event SelectedItemChanged()

        Property SelectedItem As ITreeNode

        Property HighlightedItem As ITreeNode

        ''' <summary>
        ''' Besides the roots, takes a flag that forces display.
        ''' </summary>
        Sub SetLibraryRoots(libraryRoots As IEnumerable(Of ILibraryRoot),
                            forceDisplay As Boolean)

        Sub RemoveStorageUnits(cachedStorageUnitsToRemove As IEnumerable(Of ICachedStorageUnit))
        Sub AddStorageUnits(cachedStorageUnitsToAdd As IEnumerable(Of ICachedStorageUnit))

        Sub ApplyFilter(filter As IResultsFilter)

        Sub HighlightMatchingTreeNode(distantPath As String)

        Function GetTreeNode(distantPath As StructuredPath) As ITreeNode

        ''' <summary>
        ''' Marking takes a whole list of units while unmarking takes a single unit, so a caller
        ''' unmarks units one by one. CleanSynchronizationMarkers is the separate call that clears
        ''' the markers.
        ''' </summary>
        Sub MarkNewStorageUnitsHierarchyAsBeingSynchronized(storageUnits As List(Of ICachedStorageUnit))
        Sub UnmarkStorageUnitsHierarchyAsBeingSynchronized(storageUnits As ICachedStorageUnit)

        Sub CleanSynchronizationMarkers()

    End Interface

End Namespace
