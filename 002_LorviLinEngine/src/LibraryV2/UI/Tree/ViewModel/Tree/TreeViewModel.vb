Imports System.Collections.ObjectModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.DynamicTemplate
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Filters
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.StorageUnit

Namespace LibraryV2.UI.Tree.ViewModel.Tree
    ''' <summary>
    ''' The library tree: one folder node per library root, the folders below it, and one node per
    ''' cached storage unit, whose kind follows the items it stores.
    ''' </summary>
    Friend Class TreeViewModel
        Inherits NotifyPropertyChangedBase
        Implements ITreeViewModel

        Private ReadOnly _libraryRootViewModels As New ObservableCollection(Of FolderViewModel)
        Private ReadOnly _storageUnits As New List(Of ICachedStorageUnit)
        Private _selectedItem As ITreeNode
        Private _highlightedItem As ITreeNode

        Public Event SelectedItemChanged() Implements ITreeViewModel.SelectedItemChanged

        Public Sub New(libraryRoots As IEnumerable(Of ILibraryRoot), cachedStorageUnits As IEnumerable(Of ICachedStorageUnit))
            _storageUnits.AddRange(cachedStorageUnits)
            SetLibraryRoots(libraryRoots, True)
        End Sub

        Public ReadOnly Property LibraryRootViewModels As IEnumerable(Of FolderViewModel) Implements ITreeViewModel.LibraryRootViewModels
            Get
                Return _libraryRootViewModels
            End Get
        End Property

        ''' <summary>
        ''' Until a filter is applied, everything is included.
        ''' </summary>
        Public Property CurrentFilter As IResultsFilter = New CompositeFilter(New List(Of IResultsFilter)) Implements ITreeViewModel.CurrentFilter

        Public Property SelectedItem As ITreeNode Implements ITreeViewModel.SelectedItem
            Get
                Return _selectedItem
            End Get
            Set(value As ITreeNode)
                If _selectedItem Is value Then Return
                _selectedItem = value
                NotifyPropertyChanged(NameOf(SelectedItem))
                RaiseEvent SelectedItemChanged()
            End Set
        End Property

        Public Property HighlightedItem As ITreeNode Implements ITreeViewModel.HighlightedItem
            Get
                Return _highlightedItem
            End Get
            Set(value As ITreeNode)
                _highlightedItem = value
                NotifyPropertyChanged(NameOf(HighlightedItem))
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the tree for these roots from the storage units already known.
        ''' </summary>
        Public Sub SetLibraryRoots(libraryRoots As IEnumerable(Of ILibraryRoot), forceDisplay As Boolean) Implements ITreeViewModel.SetLibraryRoots
            _libraryRootViewModels.Clear()
            For Each libraryRoot In libraryRoots
                _libraryRootViewModels.Add(New FolderViewModel(libraryRoot, Me) With {.IsExpanded = forceDisplay})
            Next
            For Each cachedStorageUnit In _storageUnits
                AddNode(cachedStorageUnit)
            Next
            ApplyFilter(CurrentFilter)
        End Sub

        Public Sub RemoveStorageUnits(cachedStorageUnitsToRemove As IEnumerable(Of ICachedStorageUnit)) Implements ITreeViewModel.RemoveStorageUnits
            For Each cachedStorageUnit In cachedStorageUnitsToRemove.ToList
                _storageUnits.RemoveAll(Function(unit) unit.DistantPath.Equals(cachedStorageUnit.DistantPath))
                RemoveNode(cachedStorageUnit.DistantPath)
            Next
        End Sub

        ''' <summary>
        ''' A unit already in the tree under the same path is replaced.
        ''' </summary>
        Public Sub AddStorageUnits(cachedStorageUnitsToAdd As IEnumerable(Of ICachedStorageUnit)) Implements ITreeViewModel.AddStorageUnits
            For Each cachedStorageUnit In cachedStorageUnitsToAdd.ToList
                RemoveStorageUnits({cachedStorageUnit})
                _storageUnits.Add(cachedStorageUnit)
                Dim node = AddNode(cachedStorageUnit)
                If node IsNot Nothing Then node.IsVisible = CurrentFilter.IsIncluded(node)
            Next
        End Sub

        Public Sub ApplyFilter(filter As IResultsFilter) Implements ITreeViewModel.ApplyFilter
            CurrentFilter = filter
            For Each root In _libraryRootViewModels
                ApplyFilter(root)
                root.RefreshIsRootVisible()
                root.NotifyDescendantsPropertiesChanged()
            Next
        End Sub

        ''' <summary>
        ''' A storage unit shows when the filter includes it; a folder, when one of its children
        ''' shows.
        ''' </summary>
        Private Sub ApplyFilter(node As ITreeNode)
            If TypeOf node Is StorageUnitViewModel Then
                node.IsVisible = CurrentFilter.IsIncluded(node)
                Return
            End If
            For Each child In node.Children
                ApplyFilter(child)
            Next
            node.IsVisible = node.Children.Any(Function(child) child.IsVisible)
        End Sub

        Public Sub HighlightMatchingTreeNode(distantPath As String) Implements ITreeViewModel.HighlightMatchingTreeNode
            Dim node = GetTreeNode(distantPath.ToStructuredPath)
            If node Is Nothing Then Return
            node.IsHighlighted = True
            HighlightedItem = node
        End Sub

        Public Function GetTreeNode(distantPath As StructuredPath) As ITreeNode Implements ITreeViewModel.GetTreeNode
            Return _libraryRootViewModels.Select(Function(root) FindNode(root, distantPath)).FirstOrDefault(Function(node) node IsNot Nothing)
        End Function

        Private Shared Function FindNode(node As ITreeNode, distantPath As StructuredPath) As ITreeNode
            If distantPath.Equals(node.DistantPath) Then Return node
            If Not (TypeOf node Is FolderViewModel AndAlso node.IsParentOf(distantPath)) Then Return Nothing
            Return node.Children.Select(Function(child) FindNode(child, distantPath)).FirstOrDefault(Function(found) found IsNot Nothing)
        End Function

        Public Sub MarkNewStorageUnitsHierarchyAsBeingSynchronized(storageUnits As List(Of ICachedStorageUnit)) Implements ITreeViewModel.MarkNewStorageUnitsHierarchyAsBeingSynchronized
            AddStorageUnits(storageUnits)
            For Each unit In storageUnits
                Dim node = GetTreeNode(unit.DistantPath)
                If node Is Nothing Then Continue For
                node.IsBeingSynchronized = True
                RefreshAncestors(node)
            Next
        End Sub

        Public Sub UnmarkStorageUnitsHierarchyAsBeingSynchronized(storageUnits As ICachedStorageUnit) Implements ITreeViewModel.UnmarkStorageUnitsHierarchyAsBeingSynchronized
            Dim node = GetTreeNode(storageUnits.DistantPath)
            If node Is Nothing Then Return
            node.IsBeingSynchronized = False
            RefreshAncestors(node)
        End Sub

        Private Shared Sub RefreshAncestors(node As ITreeNode)
            Dim ancestor = node.Parent
            While ancestor IsNot Nothing
                ancestor.IsBeingSynchronized = ancestor.Children.Any(Function(child) child.IsBeingSynchronized)
                ancestor = ancestor.Parent
            End While
        End Sub

        ''' <summary>
        ''' Units still shown as being downloaded are dropped, and every marker is cleared.
        ''' </summary>
        Public Sub CleanSynchronizationMarkers() Implements ITreeViewModel.CleanSynchronizationMarkers
            RemoveStorageUnits(_storageUnits.OfType(Of CachedStorageUnitBeingSynchronized).ToList)
            For Each root In _libraryRootViewModels
                ClearMarkers(root)
            Next
        End Sub

        Private Shared Sub ClearMarkers(node As ITreeNode)
            node.IsBeingSynchronized = False
            For Each child In node.Children
                ClearMarkers(child)
            Next
        End Sub

        Private Sub RemoveNode(distantPath As StructuredPath)
            Dim node = GetTreeNode(distantPath)
            If node?.Parent Is Nothing Then Return
            node.Parent.Children.Remove(node)
            If node Is SelectedItem Then SelectedItem = Nothing
        End Sub

        ''' <summary>
        ''' The unit goes under the root holding its path, in the folders between the two, which
        ''' are made when missing. A unit of no displayed root is left out.
        ''' </summary>
        Private Function AddNode(cachedStorageUnit As ICachedStorageUnit) As ITreeNode
            Dim root = _libraryRootViewModels.FirstOrDefault(Function(r) cachedStorageUnit.DistantPath.IsSubPathOf(r.DistantPath))
            If root Is Nothing Then Return Nothing

            Dim folder As FolderViewModel = root
            Dim segments = cachedStorageUnit.DistantPath.RelativePathFrom(root.DistantPath).GetPathSegments().ToList
            For Each segment In segments.Take(segments.Count - 1)
                Dim subFolder = folder.Children.OfType(Of FolderViewModel).FirstOrDefault(Function(f) f.Name = segment)
                If subFolder Is Nothing Then
                    subFolder = New FolderViewModel(segment, folder.DistantPath.Combine(segment), folder)
                    folder.Children.Add(subFolder)
                End If
                folder = subFolder
            Next

            Dim node = CreateStorageUnitViewModel(cachedStorageUnit, folder)
            folder.Children.Add(node)
            Return node
        End Function

        Private Shared Function CreateStorageUnitViewModel(unit As ICachedStorageUnit, parent As FolderViewModel) As StorageUnitViewModel
            Dim fileName = unit.Name
            Dim items = unit.CachedItems.Select(Function(cachedItem) cachedItem.StoredItem).ToList
            If TypeOf unit Is CachedStorageUnitBeingSynchronized Then Return New StorageUnitViewModelBeingSynchronized(fileName, unit, parent)
            If items.OfType(Of IStoredDynamicTemplate).Any Then Return New DynamicTemplateViewModel(fileName, unit, parent)
            If items.OfType(Of IStoredSlideDeck).Any Then Return New SlideViewModel(fileName, unit, parent)
            If items.OfType(Of IPowerpointStoredShape).Any Then Return New PowerpointShapeViewModel(fileName, unit, parent)
            If items.OfType(Of IStoredShape).Any Then Return New ShapeViewModel(fileName, unit, parent)
            If items.OfType(Of IStoredSheetDeck).Any Then Return New SheetViewModel(fileName, unit, parent)
            If items.OfType(Of IStoredWorkbook).Any Then Return New WorkbookViewModel(fileName, unit, parent)
            If items.OfType(Of IStoredRange).Any Then Return New RangeViewModel(fileName, unit, parent)
            If items.OfType(Of IStoredDocument).Any Then Return New DocumentViewModel(fileName, unit, parent)
            ' An empty library presentation still takes slides.
            If unit.DistantPath.Extension() = PowerPointPublisher.ArchiveExtension Then Return New SlideViewModel(fileName, unit, parent)
            Return New ShapeViewModel(fileName, unit, parent)
        End Function
    End Class
End Namespace
