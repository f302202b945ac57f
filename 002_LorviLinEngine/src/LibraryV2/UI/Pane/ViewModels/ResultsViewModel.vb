' Runs text searches over a local cache off the calling thread, turns the hits into item view
' models sorted alphanumerically, and filters a tree view model with the filters menu and, while
' text is entered, the search results. The flow is: the SearchText setter calls SearchAsync, which
' runs SearchSortThenFilterTreeAndResults, which runs AdaptTreeToResults and
' FilterSearchResultsByItemSelectedInTree, and then SignalRefresh pushes DisplayedItems to the
' bottom-pane callback. Two lists hold the shared state: the full sorted results, and the subset
' left after applying the tree selection. Changing the tree selection only repeats the second
' step, and a new search cancels the one still running.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Notifications
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.LibraryV2.Tracking
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Filters
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Notifications
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Tree
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace LibraryV2.UI.Pane.ViewModels
Public Class ResultsViewModel
    Inherits NotifyPropertyChangedBase

#Region "instances"

    Private ReadOnly _asyncHelper As IAsyncHelper
    Private ReadOnly _localCache As ILocalCache
    Private ReadOnly _suggestionsLibrary As ISuggestionsLibrary

    Private ReadOnly _treeLocalCacheUpdater As TreeViewModelUpdater
    ''' <summary>
    ''' Replaced on every SearchAsync call. Cancelling the previous source makes its background run
    ''' stop at the next checkpoint in SearchSortThenFilterTreeAndResults.
    ''' </summary>
    Private _currentlyRunningSearch As Threading.CancellationTokenSource
    Private _searchText As String

    ''' <summary>
    ''' The full result list, already built and sorted. Both SearchSortThenFilterTreeAndResults and
    ''' RestrictPossibleSearchResultsTo overwrite it, and every selection filter pass starts from
    ''' it.
    ''' </summary>
    Private _unfilteredOrderedSearchResults As List(Of ItemViewModel)
    ''' <summary>
    ''' Derived from the unfiltered list by tree selection or library visibility. It stays Nothing
    ''' until the first filter pass, and until then DisplayedItems returns Nothing.
    ''' </summary>
    Private _searchAndSelectionFilterResults As List(Of ItemViewModel)

    Private ReadOnly _attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer

#End Region

#Region "Trees"

    Public Property TreeViewModel As ITreeViewModel

#End Region

#Region "filters "

    ''' <summary>
    ''' Built from the raw results of the last search that ran to completion, and added to the tree
    ''' filters only while search text is present.
    ''' </summary>
    Private Property SearchFilter As IResultsFilter

    Public ReadOnly Property FiltersMenuViewModel As FiltersMenuViewModel

#End Region

#Region "Notifications"

    Public ReadOnly Property NotificationsViewModel As NotificationsViewModel

#End Region

#Region "Refresh command actions"

    ''' <summary>
    ''' Optional callbacks supplied by the host. Every call goes through ?.Invoke, so a Nothing
    ''' callback is skipped.
    ''' </summary>
    Private Property UpdateBottomPaneItems As Action(Of List(Of ItemViewModel))

    Private Property UpdateDisplayResultPane As Action(Of Boolean)

#End Region

#Region "Displayed items"

    ''' <summary>
    ''' Recomputed on every read from the selection-filtered list. It removes each item type whose
    ''' toggle is off and then applies the tag filter. Turning ShowShapes off removes both shape
    ''' view model types.
    ''' </summary>
    Public ReadOnly Property DisplayedItems As List(Of ItemViewModel)
        Get
            If _searchAndSelectionFilterResults Is Nothing Then Return Nothing

            Dim itemsToDisplay = _searchAndSelectionFilterResults

            If Not FiltersMenuViewModel.ShowSlides Then
                itemsToDisplay = GetItemsExcludingType(Of PowerpointSlideDeckItemViewModel)(itemsToDisplay)
            End If

            If Not FiltersMenuViewModel.ShowTemplates Then
                itemsToDisplay = GetItemsExcludingType(Of PowerPointTemplateItemViewModel)(itemsToDisplay)
            End If

            If Not FiltersMenuViewModel.ShowShapes Then
                itemsToDisplay = GetItemsExcludingType(Of OldPowerPointShapeItemViewModel)(itemsToDisplay)
                itemsToDisplay = GetItemsExcludingType(Of ShapeItemViewModel)(itemsToDisplay)
            End If

            If Not FiltersMenuViewModel.ShowWorkbooks Then
                itemsToDisplay = GetItemsExcludingType(Of ExcelWorkbookItemViewModel)(itemsToDisplay)
            End If

            If Not FiltersMenuViewModel.ShowSheets Then
                itemsToDisplay = GetItemsExcludingType(Of ExcelSheetDeckItemViewModel)(itemsToDisplay)
            End If

            If Not FiltersMenuViewModel.ShowDocuments Then
                itemsToDisplay = GetItemsExcludingType(Of WordDocumentItemViewModel)(itemsToDisplay)
            End If

            If Not FiltersMenuViewModel.ShowTexts Then
                itemsToDisplay = GetItemsExcludingType(Of WordRangeItemViewModel)(itemsToDisplay)
            End If

            itemsToDisplay = GetItemsWithCorrespondingTags(itemsToDisplay, FiltersMenuViewModel.TagFiltersViewModel.SelectedItems)

            Return itemsToDisplay
        End Get
    End Property

    Public Sub SelectAndHighlightInRequestedTree(distantPath As String)
        ' GetValueOrDefault turns a missing tree or a missing highlight into False. The old
        ' highlight is cleared here only when the highlighted node has children.
        If (TreeViewModel?.HighlightedItem?.Children.Any()).GetValueOrDefault() Then
            TreeViewModel.HighlightedItem.IsHighlighted = False
        End If
        TreeViewModel?.HighlightMatchingTreeNode(distantPath)
    End Sub

    ''' <summary>
    ''' LINQ Except is a set operation, so besides removing items of type T it also collapses
    ''' duplicate entries in the list into one.
    ''' </summary>
    Private Shared Function GetItemsExcludingType(Of T As ItemViewModel)(items As List(Of ItemViewModel)) As List(Of ItemViewModel)
        Dim itemsOfTypeToExclude As IEnumerable(Of T) = items.OfType(Of T)()
        Return items.Except(itemsOfTypeToExclude).ToList()
    End Function

    ''' <summary>
    ''' Keeps an item only when it carries every selected tag. For example, with A and B selected,
    ''' an item tagged A, B and C stays but one tagged only A is dropped. A Nothing or empty
    ''' selection returns the list unchanged.
    ''' </summary>
    Private Shared Function GetItemsWithCorrespondingTags(items As List(Of ItemViewModel), tagsFilter As IEnumerable(Of Filters.TagViewModel)) As List(Of ItemViewModel)
        If tagsFilter Is Nothing Then
            Return items
        End If

        Dim selectedItems As HashSet(Of Tag) = tagsFilter.Select(Function(t) t.Tag).ToHashSet
        If Not selectedItems.Any Then
            Return items
        End If

        Dim itemsOfTypeToExclude As List(Of ItemViewModel) = items.Where(Function(item) selectedItems.IsSubsetOf(item.CachedItem.StoredItem.Tags)).ToList()
        Return itemsOfTypeToExclude
    End Function

#End Region

    ''' <summary>
    ''' The result pane is shown when search text is non-empty or a tree node is selected.
    ''' </summary>
    Private ReadOnly Property DisplayResultPane As Boolean
        Get
            Return IsSearchActive OrElse TreeViewModel?.SelectedItem IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Goes through the SearchText setter, so clearing the text also starts a new search and adapts
    ''' the tree selection.
    ''' </summary>
    Public ReadOnly Property ClearSearch As ICommand = New ActionCommand(Sub() SearchText = String.Empty, True, "Library Pane clear search")

    Public Property SearchText As String
        Get
            Return _searchText
        End Get
        Set(value As String)
            ' The tracking flag is updated before the tree check, so it stays current even on an
            ' instance built without a tree, where the rest of the setter is skipped.
            _searchText = value
            NinjectHelpers.NinjectKernel.Get(Of ILibraryInsertionTracking).SearchIsActive = IsSearchActive

            If TreeViewModel Is Nothing Then
                Exit Property
            End If

            NotifyPropertyChanged("SearchText")
            ' changeNode makes the background run adjust the tree selection and highlight once
            ' results are ready.
            SearchAsync(changeNode:=True)
        End Set
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Sets only the callbacks, the popup displayer and empty filter and notification models.
    ''' Without a tree, cache or async helper, the SearchText setter stops right after updating the
    ''' tracking flag.
    ''' </summary>
    Public Sub New(updateBottomPaneItems As Action(Of List(Of ItemViewModel)),
                   updateDisplayResultPane As Action(Of Boolean),
                   attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)

        Me.UpdateBottomPaneItems = updateBottomPaneItems
        Me.UpdateDisplayResultPane = updateDisplayResultPane
        _attachedPopupWindowDisplayer = attachedPopupWindowDisplayer
        _FiltersMenuViewModel = New FiltersMenuViewModel(Me, New TagFiltersViewModel(New List(Of Tag)))

        _NotificationsViewModel = New NotificationsViewModel()
    End Sub

    ''' <summary>
    ''' Chains to the light constructor, then replaces the filter and notification models with
    ''' cache-backed ones. The tree must exist before the updater and the first search, which both
    ''' read it.
    ''' </summary>
    Public Sub New(
        libraryRoots As IList(Of ILibraryRoot),
        localCache As ILocalCache,
        syncSystem As ISyncSystem,
        suggestionsLibrary As ISuggestionsLibrary,
        Optional updateBottomPaneItems As Action(Of List(Of ItemViewModel)) = Nothing,
        Optional updateDisplayResultPane As Action(Of Boolean) = Nothing,
        Optional attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer = Nothing
        )
        Me.New(updateBottomPaneItems, updateDisplayResultPane, attachedPopupWindowDisplayer)

        _localCache = localCache
        _suggestionsLibrary = suggestionsLibrary

        _asyncHelper = NinjectHelpers.NinjectKernel.Get(Of IAsyncHelper)()
        TreeViewModel = New Global.LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Tree.TreeViewModel(libraryRoots, localCache.GetLibraryRootsContent(libraryRoots))
        _FiltersMenuViewModel = New FiltersMenuViewModel(Me, New TagFiltersViewModel(localCache.Tags))

        _NotificationsViewModel = New NotificationsViewModel(localCache, libraryRoots, New CachedNotificationsReader(), New SuggestionsCacheHelper(localCache))
        ' Passing ResetResults means cache-driven tree updates through the updater can start a
        ' fresh search.
        _treeLocalCacheUpdater = New TreeViewModelUpdater(TreeViewModel, AddressOf ResetResults)

        SearchAsync()

        ' A selection change re-filters the existing results instead of searching again.
        AddHandler TreeViewModel.SelectedItemChanged, AddressOf FilterResultsAsync
        AddHandler syncSystem.LibrarySynchronizer.CacheUpdateEnded, AddressOf NotificationsViewModel.OnCacheUpdated
        AddHandler syncSystem.LibrarySynchronizer.TagsUpdated, AddressOf RefreshTagsInFilters
    End Sub

    ''' <summary>
    ''' Renders the expected additions and removals in the tree before the cache confirms them, and
    ''' searches again only if the requirement is already met at this point.
    ''' </summary>
    Friend Sub OptimisticallyRenderTreeWithExpectedCacheChanges(toAdd As List(Of ICachedStorageUnit), toRemove As List(Of ICachedStorageUnit), requirementToRefreshTree As Requirement)
        _treeLocalCacheUpdater.OptimisticallyRenderTreeWithExpectedCacheChanges(toAdd, toRemove)
        If requirementToRefreshTree.IsMet Then
            ResetResults()
        End If
    End Sub

    Friend Sub RestartSearchAndUpdateTree(toadd As ICachedStorageUnit, requirementBeforeUpdatingTree As Requirement)
        _treeLocalCacheUpdater.UpdateStorageUnitAndRefreshTree(toadd, requirementBeforeUpdatingTree)
    End Sub

#End Region

    ''' <summary>
    ''' Only replaces the unfiltered list. The next selection filter pass narrows from it, and the
    ''' next search overwrites it.
    ''' </summary>
    Public Sub RestrictPossibleSearchResultsTo(items As List(Of ItemViewModel))
        _unfilteredOrderedSearchResults = items
    End Sub

    Public Function IsSearchActive() As Boolean
        Return Not String.IsNullOrEmpty(SearchText)
    End Function

    ''' <summary>
    ''' Called after a (complete) LibrarySynchronization. We need to reset the pane to ensure nothing was left on this
    ''' pane. The goal is to have the point of view in similar state regardless of the user's actions.
    ''' </summary>
    Friend Sub RefreshPaneAfterSync(afterResultRefreshedCallback As Action)
        ' The handler is declared before the lambda so the lambda can remove itself. The callback
        ' therefore runs once, when ResultsUpdated is raised at the end of this method.
        If afterResultRefreshedCallback IsNot Nothing Then
            Dim handler As Action = Nothing
            handler = Sub()
                          afterResultRefreshedCallback.Invoke()
                          RemoveHandler ResultsUpdated, handler
                      End Sub
            AddHandler ResultsUpdated, handler
        End If

        ' Detached so that selection changes made during the synchronous refresh do not queue
        ' background filtering. Finally reattaches the handler even on an exception, and the
        ' filtering is then done explicitly after the block.
        RemoveHandler TreeViewModel.SelectedItemChanged, AddressOf FilterResultsAsync
        Try
            _currentlyRunningSearch?.Cancel()
            ' Nothing becomes a default CancellationToken, which never reports cancellation, so
            ' the search runs to the end on the calling thread.
            SearchSortThenFilterTreeAndResults(Nothing)

            RefreshTagsInFilters()

            LastPublishAction.EvaluateNodeSelection(TreeViewModel)
        Finally
            AddHandler TreeViewModel.SelectedItemChanged, AddressOf FilterResultsAsync
        End Try
        FilterSearchResultsByItemSelectedInTree()
        LastPublishAction.SelectItemViewModelIfNeeded(_searchAndSelectionFilterResults)



        ' The bottom pane is not pushed while an admin action is still pending.
        If LastPublishAction.NoAdminActionPending Then
            SignalRefresh()
        End If

        _treeLocalCacheUpdater.CleanSynchronizationMarkersInTree()
        RaiseEvent ResultsUpdated()
    End Sub

#Region "Search logic"

    Private Event ResultsUpdated As Action


#End Region

#Region "refresh actions"

    ''' <summary>
    ''' Filtering and the refresh run in the background. Pane visibility is updated at once, using
    ''' the current selection.
    ''' </summary>
    Private Sub FilterResultsAsync()
        _asyncHelper.RunAsync(Sub()
                                  FilterSearchResultsByItemSelectedInTree()
                                  SignalRefresh()
                              End Sub)

        UpdateDisplayResultPane?.Invoke(DisplayResultPane)
    End Sub

    Public Sub SignalRefresh()
        UpdateBottomPaneItems?.Invoke(DisplayedItems)
        UpdateDisplayResultPane?.Invoke(DisplayResultPane)
    End Sub

#End Region

#Region "search actions"

    Public Sub ResetResults()
        SearchAsync()
    End Sub

    ''' <summary>
    ''' The token is copied into a local so the closure keeps watching this run's source even after
    ''' a later call replaces the field.
    ''' </summary>
    Private Sub SearchAsync(Optional changeNode As Boolean = False)
        _currentlyRunningSearch?.Cancel()
        _currentlyRunningSearch = New System.Threading.CancellationTokenSource

        Dim cancelToken As Threading.CancellationToken = _currentlyRunningSearch.Token
        _asyncHelper.RunAsync(
            Sub()
                SearchSortThenFilterTreeAndResults(cancelToken)
                SignalRefresh()

                If changeNode Then
                    AdaptTreeSelectionAndHighlight()
                End If
            End Sub, cancelToken)
    End Sub

    ''' <summary>
    ''' Cancellation is checked between each costly step. A cancelled run returns before
    ''' SearchFilter is replaced and the tree is re-filtered, though the unfiltered list may already
    ''' hold its partial work.
    ''' </summary>
    Private Sub SearchSortThenFilterTreeAndResults(cancellationToken As Threading.CancellationToken)
        ' Early stop if cancellation requested
        If cancellationToken.IsCancellationRequested Then
            Return
        End If

        ' Perform the search
        Dim results As ISearchResults = _localCache.Search(SearchText)

        ' Early stop if cancellation requested
        If cancellationToken.IsCancellationRequested Then
            Return
        End If

        ' Create result viewmodels
        _unfilteredOrderedSearchResults = ItemViewModelFactory.BuildViewModels(results.SearchResults, _suggestionsLibrary, _attachedPopupWindowDisplayer).ToList

        ' Early stop if cancellation requested
        If cancellationToken.IsCancellationRequested Then
            Return
        End If

        ' Sort results by alphabetical order
        _unfilteredOrderedSearchResults = ItemSorter.SortItemsAlphanumerically(_unfilteredOrderedSearchResults)

        ' Early stop if cancellation requested
        If cancellationToken.IsCancellationRequested Then
            Return
        End If

        ' Created only after every step succeeds, so the tree filter always matches the results
        ' just built.
        SearchFilter = New SearchFilter(results)
        AdaptTreeToResults()
    End Sub

    Private Sub RefreshTagsInFilters()
        FiltersMenuViewModel.TagFiltersViewModel.UpdateTags(_localCache.Tags)
    End Sub

    ''' <summary>
    ''' The search results are filtered by the text input and the node selected in the tree
    ''' </summary>
    Public Sub AdaptTreeToResults()
        If TreeViewModel Is Nothing Then
            Return
        End If

        ' The filters menu always applies to the tree. The search filter is added only while text
        ' is present, so with empty text the tree shows every node the menu allows.
        Dim treeFilters = New List(Of IResultsFilter) From {
                FiltersMenuViewModel
            }
        If IsSearchActive() Then
            treeFilters.Add(SearchFilter)
        End If

        Dim compositeFilter As New CompositeFilter(treeFilters)
        TreeViewModel.ApplyFilter(compositeFilter)
        FilterSearchResultsByItemSelectedInTree()
    End Sub

    ''' <summary>
    ''' In addition to the tree being filtered by search(text) results. It should show as much matching results as possible from the selected item.
    ''' </summary>
    Private Sub FilterSearchResultsByItemSelectedInTree()
        ' A visible selected node keeps only results whose distant path lies under it. With no
        ' selection, or a hidden one, results are limited to visible libraries.
        If TreeViewModel.SelectedItem IsNot Nothing AndAlso TreeViewModel.SelectedItem.IsVisible Then
            _searchAndSelectionFilterResults = (From item In _unfilteredOrderedSearchResults Where TreeViewModel.SelectedItem.IsParentOf(item.CachedItem.CachedStorageUnit.DistantPath)).ToList
        Else
            _searchAndSelectionFilterResults = (From itemViewModel In _unfilteredOrderedSearchResults Where itemViewModel.BelongsToAVisibleLibrary()).ToList
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs only after a text change. Starting to type clears any selection, and clearing the text
    ''' returns focus to a highlighted node that is not selected.
    ''' </summary>
    Private Sub AdaptTreeSelectionAndHighlight()
        If SearchBecomesActiveWhileNodeSelected() Then
            RemoveSelection()
        End If
        If SearchBecomesInactiveWhileNodeHighlighted() Then
            FocusHighlightedItem()
        End If
    End Sub

    Private Function SearchBecomesActiveWhileNodeSelected() As Boolean
        Return IsSearchActive() AndAlso TreeViewModel.SelectedItem IsNot Nothing
    End Function

    Private Sub RemoveSelection()
        TreeViewModel.SelectedItem.IsSelected = False
        TreeViewModel.SelectedItem = Nothing
        TreeViewModel.HighlightedItem = Nothing
    End Sub

    Private Function SearchBecomesInactiveWhileNodeHighlighted() As Boolean
        ' Is compares references, so this is true only when the selected and highlighted nodes are
        ' different objects.
        Return Not IsSearchActive AndAlso TreeViewModel.HighlightedItem IsNot Nothing AndAlso Not (TreeViewModel.SelectedItem Is TreeViewModel.HighlightedItem)
    End Function

    ''' <summary>
    ''' Needs a non-Nothing HighlightedItem, because the last line dereferences it. The old node is
    ''' deselected before its ancestors are expanded and the highlighted node becomes the selection.
    ''' </summary>
    Private Sub FocusHighlightedItem()
        If TreeViewModel.SelectedItem IsNot Nothing Then
            TreeViewModel.SelectedItem.IsSelected = False
        End If
        Expand(TreeViewModel.HighlightedItem)
        TreeViewModel.SelectedItem = TreeViewModel.HighlightedItem
        TreeViewModel.SelectedItem.IsSelected = True
    End Sub

    ''' <summary>
    ''' Walks up through Parent recursively, expanding each ancestor. Nothing is ignored, so callers
    ''' such as ExpandMultiple need not check the node they look up.
    ''' </summary>
    Private Shared Sub Expand(node As ITreeNode)
        If node Is Nothing Then
            Return
        End If
        node.IsExpanded = True

        If node.Parent IsNot Nothing Then
            Expand(node.Parent)
        End If
    End Sub

    Friend Sub ExpandMultiple(distantPathes As IEnumerable(Of StructuredPath))
        distantPathes.Select(Function(d) TreeViewModel.GetTreeNode(d)).ForEach(AddressOf Expand)
    End Sub

    Public Sub HighlightAndFocusTreeNode(distantPath As StructuredPath)
        SelectAndHighlightInRequestedTree(distantPath.PathAsString)
        FocusHighlightedItem()
    End Sub

    Public Function IsNodeAlreadySelected(distantPath As StructuredPath) As Boolean
        ' With no selected node the left side is Nothing, which VB compares as an empty string, so
        ' the result is then False for any non-empty path.
        Return TreeViewModel.SelectedItem?.DistantPath?.PathAsString = distantPath.PathAsString
    End Function

    Public Function GetCachedItem(itemId As String) As ICache(Of IStoredItem)
        ' Single throws if the containing storage unit holds no item, or more than one item, with
        ' this id.
        Return _localCache.GetCachedStorageUnitContainingStoredItem(itemId).CachedItems.Single(Function(ci) ci.StoredItem.Id = itemId)
    End Function

    ''' <summary>
    ''' Only the notifications are reinitialized. Results and tree state are left as they are.
    ''' </summary>
    Public Sub Reinitialize()
        NotificationsViewModel.Reinitialize()
    End Sub

End Class

End Namespace
