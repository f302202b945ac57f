' Groups the links of a caching repository into one child view model per issue status and exposes
' them through a live-sorted collection view. Each repository event is handled on the dispatcher.
' Loaded and Refreshed trigger a full rebuild through Refresh, LinksUpdated triggers an
' incremental update, and LinksRemoved removes links. Children are created for newly seen issue
' statuses, and any child left empty is removed and disposed. The active filter is kept here and
' passed to every new child. Totals and selection state are computed from the children on demand
' and re-announced after each change, and the repository handlers attached in the constructor stay
' until Dispose.
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.IssuesPage
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container

    Public Class IssuesViewLinksViewModelContainer
        Inherits NotifyPropertyChangedBase
        Implements IIssuesViewLinksViewModelContainer

        Private ReadOnly _dispatcher As IThreadDispatcher
        Private ReadOnly _cachingLinkRepository As ICachingLinkRepository
        Private ReadOnly _linkFactory As ILinkFactory
        ''' <summary>
        ''' Starts as an AlwaysValidFilter instance until Filter replaces it. The current value is
        ''' handed to each newly created child and reapplied to all children by Refresh.
        ''' </summary>
        Private _activeFilter As IFilter = New AlwaysValidFilter
        ''' <summary>
        ''' Holds at most one child per issue status, because CreateIssueTypeViewModelsIfNeeded
        ''' skips statuses that already have one. Refresh and OnLinksRemoved depend on this when
        ''' they look a child up with Single.
        ''' </summary>
        Private ReadOnly _issueTypeViewModels As New ObjectModel.ObservableCollection(Of IIssueTypeViewModel)

        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService

        Public Event AskClearFilter() Implements ILinksViewModelContainer.AskClearFilter

        ''' <summary>
        ''' The command only raises AskClearFilter; _activeFilter stays unchanged until something
        ''' calls Filter.
        ''' </summary>
        Public ReadOnly Property ClearFilterCommand As Windows.Input.ICommand = New ActionCommand(Sub(parameter) RaiseEvent AskClearFilter(), True, "Issues view links container asks to clear filters") Implements ILinksViewModelContainer.ClearFilterCommand

        Public ReadOnly Property ViewType As ViewType = ViewType.Issues Implements ILinksViewModelContainer.ViewType

        ''' <summary>
        ''' Always Nothing, so this container is the top of the node tree that Show resolves paths
        ''' against.
        ''' </summary>
        Public ReadOnly Property ParentNode As ITreeNode(Of ComponentModel.ICollectionView) = Nothing Implements ILinksViewModelContainer.ParentNode
        Public ReadOnly Property Children As ComponentModel.ICollectionView Implements ILinksViewModelContainer.Children

        Public ReadOnly Property TotalNumberOfVisibleLinks As Integer Implements ILinksViewModelContainer.TotalNumberOfVisibleLinks
            Get
                ' Sums over every child, hidden ones included, and relies on each child to report
                ' only its own visible links; children showing 3 and 0 links give 3.
                Return _issueTypeViewModels.Sum(Function(issueTypeViewModel) issueTypeViewModel.NumberOfVisibleLinks)
            End Get
        End Property

        Public Property AllVisibleNodesAreSelected As Boolean Implements ILinksViewModelContainer.AllVisibleNodesAreSelected
            Get
                ' The Any check matters because All over an empty sequence returns True. If the
                ' filter hides every child, or there are no children, the result is False rather
                ' than True.
                Return _issueTypeViewModels.Any(Function(issueViewModel) issueViewModel.IsVisible) AndAlso
                    _issueTypeViewModels.Where(Function(issueViewModel) issueViewModel.IsVisible).All(Function(issueViewModel) issueViewModel.IsSelected)
            End Get
            Set(Value As Boolean)
                ' Only visible children are changed, so children hidden by the filter keep their
                ' previous selection.
                _issueTypeViewModels.Where(Function(issueViewModel) issueViewModel.IsVisible) _
                    .ForEach(Sub(issueViewModel)
                                 issueViewModel.IsSelected = Value
                             End Sub)
                NotifyPropertyChanged("AllVisibleNodesAreSelected")
                NotifyPropertyChanged("SelectedVisibleLinks")
            End Set
        End Property

        Public Property HighlightedNodePath() As NodePath Implements ILinksViewModelContainer.HighlightedNodePath
            Get
                Return _highlightedNodePath
            End Get
            Set(Value As NodePath)
                _highlightedNodePath = Value
                NotifyPropertyChanged("HighlightedNodePath")
            End Set
        End Property

        Private _highlightedNodePath As NodePath

        Public ReadOnly Property SelectedVisibleLinks As List(Of LinkViewModel) Implements ILinksViewModelContainer.SelectedVisibleLinks
            Get
                ' A child counts only when it is both selected and visible. Its visible links are
                ' then flattened into one new list on every read.
                Return _issueTypeViewModels.Where(Function(issueViewModel) issueViewModel.IsSelected AndAlso issueViewModel.IsVisible).SelectMany(Function(issueViewModel) issueViewModel.GetVisibleLinkViewModels()).ToList()
            End Get
        End Property

        Public Sub New(dispatcher As IThreadDispatcher, cachingLinkRepository As ICachingLinkRepository, linkFactory As ILinkFactory, excelLinkManagerNavigationService As IExcelLinkManagerNavigationService)
            _dispatcher = dispatcher
            _cachingLinkRepository = cachingLinkRepository
            _linkFactory = linkFactory
            _excelLinkManagerNavigationService = excelLinkManagerNavigationService
            ' The collection view wraps the observable collection, so later Add and Remove calls
            ' show up in the view without reassigning Children. The initial Refresh fills the view
            ' without waiting for a repository event.
            Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(_issueTypeViewModels)
            AddHandlers()
            Refresh()
        End Sub

        Public Sub Filter(newfilter As IFilter) Implements ILinksViewModelContainer.Filter
            ' Refresh reapplies the new filter to every child inside its dispatched work and also
            ' re-announces the visibility-dependent properties there.
            _activeFilter = newfilter
            Refresh()
            UpdateVisibilityDependantProperties()
        End Sub

        Private Sub UpdateVisibilityDependantProperties()
            ' None of these four properties has a backing field, so each change to the children
            ' must be followed by this call for bindings to see new values.
            NotifyPropertiesChanged(NameOf(TotalNumberOfVisibleLinks), NameOf(SelectedVisibleLinks), NameOf(AllVisibleNodesAreSelected), NameOf(AnyIssues))
        End Sub

        Public Property IsRefreshing As Boolean Implements ILinksViewModelContainer.IsRefreshing
            Get
                Return _isRefreshing
            End Get
            Set(value As Boolean)
                _isRefreshing = value
                NotifyPropertiesChanged(NameOf(IsRefreshing))
            End Set
        End Property

        Private _isRefreshing As Boolean

        Public ReadOnly Property AnyIssues As Boolean Implements IIssuesViewLinksViewModelContainer.AnyIssues
            Get
                Return _issueTypeViewModels.Any()
            End Get
        End Property

        Public Sub Dispose() Implements ILinksViewModelContainer.Dispose
            ' Detaching from the repository first means later repository events no longer queue
            ' work against children that are being disposed.
            RemoveHandlers()
            _issueTypeViewModels?.ForEach(
                Sub(issueViewModel)
                    issueViewModel.Dispose()
                End Sub)
        End Sub

        Private Sub AddHandlers()
            AddHandler _cachingLinkRepository.LinksUpdated, AddressOf OnLinksUpdated
            AddHandler _cachingLinkRepository.LinksRemoved, AddressOf OnLinksRemoved
            AddHandler _cachingLinkRepository.Refreshing, AddressOf OnRefreshing
            AddHandler _cachingLinkRepository.Refreshed, AddressOf OnRefreshed
            AddHandler _cachingLinkRepository.ExceptionWhileRefreshing, AddressOf OnExceptionWhileRefreshing
            AddHandler _cachingLinkRepository.Loaded, AddressOf OnLoaded
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler _cachingLinkRepository.LinksUpdated, AddressOf OnLinksUpdated
            RemoveHandler _cachingLinkRepository.LinksRemoved, AddressOf OnLinksRemoved
            RemoveHandler _cachingLinkRepository.Refreshing, AddressOf OnRefreshing
            RemoveHandler _cachingLinkRepository.Refreshed, AddressOf OnRefreshed
            RemoveHandler _cachingLinkRepository.ExceptionWhileRefreshing, AddressOf OnExceptionWhileRefreshing
            RemoveHandler _cachingLinkRepository.Loaded, AddressOf OnLoaded
        End Sub

        ''' <summary>
        ''' Together with OnRefreshed and OnExceptionWhileRefreshing, this keeps IsRefreshing True
        ''' from the repository's Refreshing event until it either finishes or reports an exception.
        ''' </summary>
        Private Sub OnRefreshing()
            IsRefreshing = True
        End Sub

        Private Sub OnRefreshed(size As Integer)
            ' Requests the rebuild before clearing the flag; the size argument is not used.
            Refresh()
            IsRefreshing = False
        End Sub

        Private Sub OnExceptionWhileRefreshing(ex As Exception)
            IsRefreshing = False
        End Sub

        ''' <summary>
        ''' A load triggers the same full rebuild as a refresh; size is ignored.
        ''' </summary>
        Private Sub OnLoaded(size As Integer)
            Refresh()
        End Sub

        Private Sub Refresh()
            _dispatcher.Dispatch(
                Sub()
                    ' Full rebuild from one snapshot of all repository links: create missing
                    ' children, push each status group to its child, drop empty children, then
                    ' reapply the filter.
                    Dim links = _cachingLinkRepository.GetAllLinks()

                    Dim issueTypesFound = links.Select(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status).Where(Function(status) status.IsIssue())

                    ' Must run before the grouping below, because Single throws when no child
                    ' exists for a group's status.
                    CreateIssueTypeViewModelsIfNeeded(issueTypesFound)

                    Dim allIssueLinks = links.Where(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status.IsIssue())

                    allIssueLinks.GroupBy(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status) _
                            .ForEach(
                                Sub(grouping)
                                    ' Only statuses that still have issue links receive content
                                    ' here. A child whose status no longer appears gets nothing
                                    ' and is removed by the next step if it is empty.
                                    _issueTypeViewModels.Single(Function(vm) vm.IssueType = grouping.Key).RefreshContent(grouping)
                                End Sub)

                    RemoveEmptyIssueTypeViewModels()

                    _issueTypeViewModels.ForEach(
                        Sub(issueTypeViewModel)
                            ' Reapplying the filter after content changes makes visibility reflect
                            ' the new links as well as the active filter.
                            issueTypeViewModel.ApplyFilter(_activeFilter)
                        End Sub)
                    UpdateVisibilityDependantProperties()
                End Sub)
        End Sub

        Private Sub RemoveEmptyIssueTypeViewModels()
            ' ToList materialises the empty children first, so the collection is not modified
            ' while the query is still enumerating it.
            Dim issueTypesToRemove = (From vm In _issueTypeViewModels Where vm.IsEmpty()).ToList()
            issueTypesToRemove.ForEach(
                Sub(issueTypeViewModel)
                    RemoveIssueTypeViewModel(issueTypeViewModel)
                End Sub)
        End Sub

        Private Function CreateIssueTypeViewModel(issueType As LinkWithAssociatedSlide.UpdateStatus) As IIssueTypeViewModel
            ' MultipleSourcesIssue and OutdatedDataIssue get the bulk-solvable variant, which also
            ' receives the navigation service. Every other issue status gets the plain variant.
            ' Both variants get this container and the current filter.
            If issueType = LinkWithAssociatedSlide.UpdateStatus.MultipleSourcesIssue OrElse
                    issueType = LinkWithAssociatedSlide.UpdateStatus.OutdatedDataIssue Then
                Return New BulkSolvableIssueTypeViewModel(issueType, _linkFactory, Me, _cachingLinkRepository, _excelLinkManagerNavigationService, _activeFilter)
            Else
                Return New IssueTypeViewModel(issueType, _linkFactory, Me, _cachingLinkRepository, _activeFilter)
            End If
        End Function

        Private Sub OnLinksUpdated(updates As IList(Of LinkUpdate))
            _dispatcher.Dispatch(
                Sub()
                    ' Incremental path: only the new status of each update decides which children
                    ' must exist. Every existing child is then asked to update its own link view
                    ' models, and the filter is not reapplied here.
                    Dim issueTypesFound = updates.Select(Function(update) update.NewLinkWithAssociatedSlide.Status).Where(Function(status) status.IsIssue())

                    CreateIssueTypeViewModelsIfNeeded(issueTypesFound)

                    _issueTypeViewModels.ForEach(Sub(vm) vm.UpdateLinkViewModels())
                    RemoveEmptyIssueTypeViewModels()
                    UpdateVisibilityDependantProperties()
                End Sub)
        End Sub

        Private Sub CreateIssueTypeViewModelsIfNeeded(issueTypesFound As IEnumerable(Of LinkWithAssociatedSlide.UpdateStatus))
            ' A status that already has a child is skipped, so repeated calls with the same
            ' statuses do not add duplicates.
            issueTypesFound _
                .Where(Function(issueType) Not _issueTypeViewModels.Any(Function(vm) vm.IssueType = issueType)) _
                .ForEach(
                    Sub(issueType)
                        AddIssueTypeViewModel(CreateIssueTypeViewModel(issueType))
                    End Sub)
        End Sub

        Private Sub OnLinksRemoved(links As IList(Of LinkWithAssociatedSlide))
            _dispatcher.Dispatch(
                Sub()
                    ' Links whose status is not an issue are ignored. Every remaining group
                    ' expects a child for its status, because Single throws otherwise.
                    Dim allIssueLinks = links.Where(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status.IsIssue())

                    For Each grouping In allIssueLinks.GroupBy(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status)
                        Dim vm = _issueTypeViewModels.Single(Function(vm_) vm_.IssueType = grouping.Key)
                        vm.RemoveLinkViewModels(grouping.ToList())
                        ' A child is removed as soon as its last link goes, instead of waiting for
                        ' the next rebuild.
                        If vm.IsEmpty() Then
                            RemoveIssueTypeViewModel(vm)
                        End If
                    Next

                    UpdateVisibilityDependantProperties()
                End Sub)
        End Sub

        Private Sub OnSelectionChanged(selected As Boolean)
            ' The selected argument is unused; both dependent properties are recomputed from the
            ' children.
            NotifyPropertiesChanged(NameOf(AllVisibleNodesAreSelected), NameOf(SelectedVisibleLinks))
        End Sub

        Public Sub Show(treeNode As ITreeNode(Of System.ComponentModel.ICollectionView)) Implements ILinksViewModelContainer.Show
            ' Stores the node's path relative to this container; the property setter announces the
            ' change so the view can highlight that node.
            HighlightedNodePath = treeNode.GetTreeNodePath(Me)
        End Sub

        Private Sub RemoveIssueTypeViewModel(issueTypeViewModel As IIssueTypeViewModel)
            ' The child is removed from the view, disposed, and unsubscribed, which undoes the
            ' setup done in AddIssueTypeViewModel.
            _issueTypeViewModels.Remove(issueTypeViewModel)
            issueTypeViewModel.Dispose()
            RemoveHandler issueTypeViewModel.SelectionChanged, AddressOf OnSelectionChanged
        End Sub

        Private Sub AddIssueTypeViewModel(issueTypeViewModel As IIssueTypeViewModel)
            ' Each child added here is also subscribed to, so its selection changes refresh the
            ' container's selection properties until RemoveIssueTypeViewModel detaches it.
            _issueTypeViewModels.Add(issueTypeViewModel)
            AddHandler issueTypeViewModel.SelectionChanged, AddressOf OnSelectionChanged
        End Sub

    End Class

End Namespace
