' Holds the content-type and tag filters of the library pane, and decides which tree nodes and
' cached items the results view shows. Each type flag setter stores its value and refuses to leave
' every flag that matters to the current Office host off. It then calls SignalRefresh, which
' re-raises change notifications for every flag and asks the results view model to re-adapt and
' refresh its tree. A change in the tag filters view model takes the same refresh path through the
' event hooked in the constructor. A storage unit node passes when its exact runtime type is in
' the enabled set and, if tags are selected, when one of its cached items carries all of them;
' other nodes show only while no filter narrows the view.
Imports System.ComponentModel
Imports Ninject
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.LibraryV2.UI.Tree
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.StorageUnit
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.Filters
Public Class FiltersMenuViewModel
    Inherits NotifyPropertyChangedBase
    Implements IResultsFilter

    ''' <summary>
    ''' Owner of the tree; SignalRefresh calls it to re-adapt the tree and refresh after every
    ''' filter change.
    ''' </summary>
    Private ReadOnly _resultsViewModel As ResultsViewModel

    Public ReadOnly Property TagFiltersViewModel As TagFiltersViewModel

    Public Property ShowShapes As Boolean
        Get
            Return _showShapes
        End Get
        Set(ByVal value As Boolean)
            _showShapes = value
            ' If this leaves every flag that matters to the current host off, the flag is turned
            ' back on, and SignalRefresh then notifies all flags so a bound checkbox shows the
            ' reverted value; with no known Office host detected this check throws
            ' InvalidOperationException.
            If AreAllFiltersUnchecked() Then
                _showShapes = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showShapes As Boolean

    Public Property ShowSlides As Boolean
        Get
            Return _showSlides
        End Get
        Set(ByVal value As Boolean)
            _showSlides = value
            If AreAllFiltersUnchecked() Then
                _showSlides = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showSlides As Boolean

    Public Property ShowWorkbooks As Boolean
        Get
            Return _showWorkbooks
        End Get
        Set(ByVal value As Boolean)
            _showWorkbooks = value
            If AreAllFiltersUnchecked() Then
                _showWorkbooks = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showWorkbooks As Boolean

    Public Property ShowSheets As Boolean
        Get
            Return _showSheets
        End Get
        Set(ByVal value As Boolean)
            _showSheets = value
            If AreAllFiltersUnchecked() Then
                _showSheets = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showSheets As Boolean

    Public Property ShowDocuments As Boolean
        Get
            Return _showDocuments
        End Get
        Set(ByVal value As Boolean)
            _showDocuments = value
            If AreAllFiltersUnchecked() Then
                _showDocuments = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showDocuments As Boolean

    Public Property ShowTexts As Boolean
        Get
            Return _showTexts
        End Get
        Set(ByVal value As Boolean)
            _showTexts = value
            If AreAllFiltersUnchecked() Then
                _showTexts = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showTexts As Boolean

    Public Property ShowTemplates As Boolean
        Get
            Return _showTemplates
        End Get
        Set(ByVal value As Boolean)
            _showTemplates = value
            If AreAllFiltersUnchecked() Then
                _showTemplates = True
            End If
            SignalRefresh()
        End Set
    End Property
    Private _showTemplates As Boolean

    Public Property IsFilterButtonChecked() As Boolean
        Get
            Return _isFilterButtonChecked
        End Get
        Set(value As Boolean)
            _isFilterButtonChecked = value
            ' Mirrors the state into the insertion tracking service, which is resolved from the
            ' Ninject kernel on every set.
            NinjectHelpers.NinjectKernel.Get(Of ILibraryInsertionTracking)().AtLeastOneFilterUnchecked = value
            SignalRefresh()
        End Set
    End Property
    Private _isFilterButtonChecked As Boolean

    Public Sub New(resultsViewModel As ResultsViewModel, tagFiltersViewModel As TagFiltersViewModel)
        _resultsViewModel = resultsViewModel
        _TagFiltersViewModel = tagFiltersViewModel
        ' A change in the tag selection runs the same refresh as a change to a type flag.
        AddHandler Me.TagFiltersViewModel.FiltersChanged, AddressOf SignalRefresh
        SetDefaultFilters()
    End Sub


    ''' <summary>
    ''' Writes the backing fields directly, so no notification, tracking update or refresh happens
    ''' here; ResetFilters adds the refresh. Example: in Excel, shapes, workbooks and sheets start
    ''' on and every other flag starts off.
    ''' </summary>
    Private Sub SetDefaultFilters()
        _showShapes = True
        _showDocuments = Engine.IsWord
        _showSheets = Engine.IsExcel
        _showSlides = Engine.IsPowerPoint
        _showTemplates = Engine.IsPowerPoint
        _isFilterButtonChecked = False
        _showTexts = Engine.IsWord
        _showWorkbooks = Engine.IsExcel
        Me.TagFiltersViewModel.ResetFilter()
    End Sub

    Public Function IsIncluded(node As ITreeNode) As Boolean Implements IResultsFilter.IsIncluded
        Dim storageUnitNode = TryCast(node, StorageUnitViewModel)
        If storageUnitNode Is Nothing Then
            ' Nodes that are not storage units are hidden as soon as any of the host's type flags
            ' is off or any tag is selected.
            Return Not AreSomeFiltersUnchecked()
        End If
        If Me.TagFiltersViewModel.SelectedItems.Any() AndAlso Not AtLeastOneItemHasCorrespondingTags(storageUnitNode.CachedStorageUnit.CachedItems) Then
            Return False
        End If
        Dim typesToInclude = GetTypesToInclude()
        ' Compares exact runtime types, so a subclass of a listed view model does not match unless
        ' it is listed itself.
        Return typesToInclude.Contains(storageUnitNode.GetType())
    End Function

    Public Function IsIncluded(cachedItem As ICache(Of IStoredItem)) As Boolean Implements IResultsFilter.IsIncluded
        Return ContainsTagFilters(cachedItem, Me.TagFiltersViewModel.SelectedItems)
    End Function

    Private Shared Function ContainsTagFilters(cachedItem As ICache(Of IStoredItem), filtersTags As IEnumerable(Of TagViewModel)) As Boolean
        ' A null selection imposes no restriction; an empty selection also passes, because All is
        ' true on an empty sequence.
        If filtersTags Is Nothing Then
            Return True
        End If
        Dim itemTags = cachedItem.StoredItem.Tags.Tags
        ' Tags combine with AND: the item must carry every selected tag.
        Return filtersTags.Select(Function(t) t.Tag).All(Function(tagFilter) itemTags.Contains(tagFilter))
    End Function

    Private Function AtLeastOneItemHasCorrespondingTags(itemsList As IEnumerable(Of ICache(Of IStoredItem))) As Boolean
        Dim selectedTags = Me.TagFiltersViewModel.SelectedItems
        ' A storage unit passes the tag check if any one of its items satisfies all the selected
        ' tags; with no cached items it fails.
        Return itemsList.Any(Function(item) ContainsTagFilters(item, selectedTags))
    End Function

    Private Sub SignalRefresh()
        ' All flags are notified, not just the changed one, because a setter may have overridden
        ' the requested value or a reset may have changed several at once.
        NotifyPropertyChanged("ShowShapes")
        NotifyPropertyChanged("ShowSlides")
        NotifyPropertyChanged("ShowWorkbooks")
        NotifyPropertyChanged("ShowSheets")
        NotifyPropertyChanged("ShowDocuments")
        NotifyPropertyChanged("ShowTexts")
        NotifyPropertyChanged("ShowTemplates")
        NotifyPropertyChanged("IsFilterButtonChecked")
        _resultsViewModel.AdaptTreeToResults()
        _resultsViewModel.SignalRefresh()
    End Sub

    Private Function AreAllFiltersUnchecked() As Boolean
        If Engine.IsPowerPoint Then
            Return Not ShowShapes AndAlso Not ShowSlides AndAlso Not ShowTemplates
        ElseIf Engine.IsExcel Then
            Return Not ShowShapes AndAlso Not ShowWorkbooks AndAlso Not ShowSheets
        ElseIf Engine.IsWord Then
            Return Not ShowShapes AndAlso Not ShowDocuments AndAlso Not ShowTexts
        End If
        Throw New InvalidOperationException("Office application unknown")
    End Function

    Public Function AreSomeFiltersUnchecked() As Boolean
        If Me.TagFiltersViewModel.SelectedItems.Any() Then
            Return True
        End If
        If Engine.IsPowerPoint Then
            ' True when any of the host's three flags is off. Example: in PowerPoint with slides
            ' unchecked this returns True, which hides non-storage-unit nodes in IsIncluded.
            Return Not (ShowShapes AndAlso ShowSlides) OrElse Not ShowTemplates
        End If
        If Engine.IsExcel Then
            Return Not (ShowShapes AndAlso ShowWorkbooks) OrElse Not ShowSheets
        End If
        If Engine.IsWord Then
            Return Not (ShowShapes AndAlso ShowDocuments) OrElse Not ShowTexts
        End If
        Throw New InvalidOperationException("Office application unknown")
    End Function

    Public Sub ResetFilters()
        SetDefaultFilters()
        SignalRefresh()
    End Sub

    Private Iterator Function GetTypesToInclude() As IEnumerable(Of Type)
        ' Nodes still being synchronized are always kept, whatever flags are set.
        Yield GetType(StorageUnitViewModelBeingSynchronized)
        ' The PowerPoint shape view model is only added when the host is PowerPoint.
        If ShowShapes AndAlso Engine.IsPowerPoint Then Yield GetType(PowerpointShapeViewModel)
        If ShowShapes Then Yield GetType(ShapeViewModel)
        If ShowSlides Then Yield GetType(SlideViewModel)
        If ShowWorkbooks Then Yield GetType(WorkbookViewModel)
        If ShowSheets Then Yield GetType(SheetViewModel)
        If ShowDocuments Then Yield GetType(DocumentViewModel)
        If ShowTexts Then Yield GetType(RangeViewModel)
        If ShowTemplates Then Yield GetType(DynamicTemplateViewModel)
    End Function
End Class
End Namespace
