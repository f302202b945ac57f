' Represents one issue category (an UpdateStatus) in the Excel link manager's issues tree, and
' keeps its child nodes in step with the links in the caching repository. It takes the repository
' links whose status equals its issue type and that pass the active filter. It groups them with a
' source comparer: groups of more than one link become PotentialSourceGroupViewModel nodes, and
' the rest become LinkViewModel nodes. These nodes are held in a private observable collection
' that the tree sees through a live-sorting collection view. RefreshContent and
' RemoveLinkViewModels reconcile that collection in place, and selection set here is pushed down
' to every group and link. The red link counter is recomputed from the visible links after each
' collection change and after selection, expansion or hover changes.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkCount
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Extensions

Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container

    Public Class BulkSolvableIssueTypeViewModel
        Inherits NotifyPropertyChangedBase
        Implements IDisposable
        Implements IIssueTypeViewModel

        Private ReadOnly _linkFactory As ILinkFactory
        Private ReadOnly _cachingLinkRepository As ICachingLinkRepository
        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService
        ''' <summary>
        ''' Replaced by ApplyFilter and read on each repository query, so it decides which links of
        ''' this issue type reach the tree.
        ''' </summary>
        Private _activeFilter As IFilter

#Region "IIssueTypeViewModel implementation"
        Public Event SelectionChanged As IIssueTypeViewModel.SelectionChangedEventHandler Implements IIssueTypeViewModel.SelectionChanged

        Public Sub New(issueType As LinkWithAssociatedSlide.UpdateStatus,
                       linkFactory As ILinkFactory,
                       parentNode As ITreeNode(Of ICollectionView),
                       cachingLinkRepository As ICachingLinkRepository,
                       excelLinkManagerNavigationService As IExcelLinkManagerNavigationService,
                       activeFilter As IFilter)
            Me.IssueType = issueType
            Me._linkFactory = linkFactory
            Me.ParentNode = parentNode
            Me._cachingLinkRepository = cachingLinkRepository
            Me._excelLinkManagerNavigationService = excelLinkManagerNavigationService
            Me._activeFilter = activeFilter
            ' Children is only a view over ObservableChildren, so every add or remove must go
            ' through ObservableChildren for the tree to see it.
            Me.Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(ObservableChildren)
            ' Each CollectionChanged notification recomputes the counter, so the counter follows
            ' children being added or removed even when no other code asks for an update.
            AddHandler ObservableChildren.CollectionChanged, (Sub() UpdateCounter())
        End Sub

        Public ReadOnly Property Name As String Implements IIssueTypeViewModel.Name
            Get
                Return IssueType.Name
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IIssueTypeViewModel.Description
            Get
                Return IssueType.Description
            End Get
        End Property

        Public ReadOnly Property Depth As Integer Implements IIssueTypeViewModel.Depth
            Get
                Return Me.GetDepth
            End Get
        End Property

        Public ReadOnly Property IssueType As LinkWithAssociatedSlide.UpdateStatus Implements IIssueTypeViewModel.IssueType

        ''' <summary>
        ''' Only UpdateCounter writes its NumberOfLinks, so the badge shows the number of visible
        ''' links.
        ''' </summary>
        Public ReadOnly Property LinkCount As New LinksCounterViewModel(LinksCounterDisplayStyle.Red) Implements IIssueTypeViewModel.LinkCount

        Private ReadOnly Property ObservableChildren As New ObservableCollection(Of ITreeViewItemViewModel)

        Public Property IsLastItem As Boolean Implements IIssueTypeViewModel.IsLastItem

        Public ReadOnly Property ParentNode As ITreeNode(Of ICollectionView) Implements IIssueTypeViewModel.ParentNode

        Public ReadOnly Property Children As ICollectionView Implements IIssueTypeViewModel.Children

        ''' <summary>
        ''' Counts link view models, not tree nodes; group nodes themselves add nothing. For
        ''' example, two visible single links plus a group of three with one hidden link gives 2 + 2
        ''' = 4.
        ''' </summary>
        Public ReadOnly Property NumberOfVisibleLinks As Integer Implements IIssueTypeViewModel.NumberOfVisibleLinks
            Get
                Return Me.GetAllLinkViewModels().Count(Function(linkViewModel As LinkViewModel) linkViewModel.IsVisible())
            End Get
        End Property

        ''' <summary>
        ''' Starts as True and is recomputed by RefreshContent from whether any link is visible; the
        ''' equality check avoids redundant change notifications.
        ''' </summary>
        Public Property IsVisible As Boolean Implements IIssueTypeViewModel.IsVisible
            Get
                Return _isVisible
            End Get
            Set(Value As Boolean)
                If _isVisible = Value Then Exit Property
                _isVisible = Value
                NotifyPropertyChanged()
            End Set
        End Property
        Private _isVisible As Boolean = True

        ''' <summary>
        ''' The filter must be stored before refreshing, because the query reads _activeFilter
        ''' rather than taking it as an argument.
        ''' </summary>
        Public Sub ApplyFilter(filter As IFilter) Implements IIssueTypeViewModel.ApplyFilter
            Me._activeFilter = filter
            Me.RefreshContent(GetFilteredLinkWithAssociatedSlidesWithCorrectIssueType())
        End Sub

        ''' <summary>
        ''' Has no equality guard, so setting the same value again still pushes it to all groups and
        ''' links and raises both notifications. Children are updated first, so SelectionChanged
        ''' handlers see consistent child state.
        ''' </summary>
        Public Property IsSelected As Boolean Implements IIssueTypeViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set(Value As Boolean)
                _isSelected = Value
                ObservableChildren.OfType(Of PotentialSourceGroupViewModel).ForEach(Sub(viewModel As PotentialSourceGroupViewModel)
                                                                                        viewModel.IsSelected = Value
                                                                                    End Sub)
                Me.GetAllLinkViewModels().ForEach(Sub(linkViewModel As LinkViewModel)
                                                      linkViewModel.IsSelected = Value
                                                  End Sub)
                NotifyPropertyChanged()
                RaiseEvent SelectionChanged(_isSelected)
                Me.UpdateCounter()
            End Set
        End Property
        Private _isSelected As Boolean

        ''' <summary>
        ''' Lazy; visibility is re-evaluated each time the result is enumerated.
        ''' </summary>
        Public Function GetVisibleLinkViewModels() As IEnumerable(Of LinkViewModel) Implements IIssueTypeViewModel.GetVisibleLinkViewModels
            Return Me.GetAllLinkViewModels().Where(Function(linkViewModel As LinkViewModel) linkViewModel.IsVisible())
        End Function

        ''' <summary>
        ''' Flattens the tree one level: direct LinkViewModels first, then the links inside each
        ''' group, in collection order. It is evaluated on each enumeration, so it reflects the
        ''' current children.
        ''' </summary>
        Private Function GetAllLinkViewModels() As IEnumerable(Of LinkViewModel)
            Return ObservableChildren.OfType(Of LinkViewModel)() _
                       .Concat(ObservableChildren.OfType(Of PotentialSourceGroupViewModel)().SelectMany(Function(group As PotentialSourceGroupViewModel) group.LinkViewModels))
        End Function

        ''' <summary>
        ''' Checks only top-level nodes, so a group that currently holds no links still makes this
        ''' non-empty.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IIssueTypeViewModel.IsEmpty
            Return Not ObservableChildren.Any()
        End Function

        ''' <summary>
        ''' Changing expansion recomputes the counter so the badge stays current whenever the node
        ''' is redrawn.
        ''' </summary>
        Public Property IsExpanded As Boolean Implements IIssueTypeViewModel.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set(Value As Boolean)
                If _isExpanded = Value Then Exit Property
                _isExpanded = Value
                NotifyPropertyChanged()
                UpdateCounter()
            End Set
        End Property
        Private _isExpanded As Boolean

        Public Property IsHovered As Boolean Implements IIssueTypeViewModel.IsHovered
            Get
                Return _isHovered
            End Get
            Set(Value As Boolean)
                If _isHovered = Value Then Exit Property
                _isHovered = Value
                NotifyPropertyChanged()
                UpdateCounter()
            End Set
        End Property
        Private _isHovered As Boolean

        ''' <summary>
        ''' Reads NumberOfVisibleLinks, which walks all children, so each call costs one pass over
        ''' every link view model.
        ''' </summary>
        Private Sub UpdateCounter()
            LinkCount.NumberOfLinks = NumberOfVisibleLinks
        End Sub
#End Region

        ''' <summary>
        ''' Turns one source grouping into a tree node: exactly one link gives a plain link view
        ''' model, and more give a group node. Outdated-data groups are labelled by source name, and
        ''' other issue types by potential source number.
        ''' </summary>
        Private Function GetITreeViewItemViewModelFrom(group As IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide)) As ITreeViewItemViewModel
            Dim linksWithAssociatedSlide As List(Of LinkWithAssociatedSlide) = group.ToList()
            If linksWithAssociatedSlide.Count = 1 Then
                Return _linkFactory.Create(linksWithAssociatedSlide.Single(), Me)
            Else
                Dim displayMode As PotentialSourceGroupViewModel.NameDisplay = If(IssueType = LinkWithAssociatedSlide.UpdateStatus.OutdatedDataIssue,
                                                                                  PotentialSourceGroupViewModel.NameDisplay.SourceName,
                                                                                  PotentialSourceGroupViewModel.NameDisplay.PotentialSourceNumber)
                Return New PotentialSourceGroupViewModel(linksWithAssociatedSlide, IssueType, _linkFactory, Me, Me._excelLinkManagerNavigationService, displayMode)
            End If
        End Function

        ''' <summary>
        ''' Removes the given links in three passes: top-level single links, then links inside
        ''' groups, then restructuring of groups that have shrunk. Ids not present in this node are
        ''' ignored.
        ''' </summary>
        Public Sub RemoveLinkViewModels(links As List(Of LinkWithAssociatedSlide)) Implements IIssueTypeViewModel.RemoveLinkViewModels
            ' Groups by Id rather than using a plain dictionary, so duplicate Ids among single
            ' links are tolerated and all view models with a matching Id are removed.
            Dim oldSingleLinksId As Dictionary(Of String, List(Of LinkViewModel)) = ObservableChildren.OfType(Of LinkViewModel)().ToDictionaryGroup(Function(link As LinkViewModel) link.Id)

            links.Where(Function(link As LinkWithAssociatedSlide) oldSingleLinksId.ContainsKey(link.Id)) _
                .SelectMany(Function(link As LinkWithAssociatedSlide)
                                Return oldSingleLinksId(link.Id)
                            End Function) _
                .ForEach(Sub(linkViewModelToRemove As LinkViewModel)
                             RemoveLinkViewModel(linkViewModelToRemove)
                         End Sub)

            ' Each group drops its own matching links; what counts as a match is decided inside
            ' the group.
            ObservableChildren.OfType(Of PotentialSourceGroupViewModel)() _
                              .ForEach(Sub(group As PotentialSourceGroupViewModel)
                                           group.RemoveLinkViewModelsIfNeeded(links)
                                       End Sub)

            ' A group left with one link is no longer a real group and collapses into a plain
            ' link. For example, a group of three that loses two links is replaced by a single
            ' LinkViewModel.
            Dim groupWithOneLink As List(Of PotentialSourceGroupViewModel) = ObservableChildren.OfType(Of PotentialSourceGroupViewModel)().Where(Function(group As PotentialSourceGroupViewModel) group.LinkViewModels.Count = 1).ToList
            ' The Select is lazy, so the replacement view models are created only when AddRange
            ' enumerates them, after the groups have been removed and disposed.
            Dim linksFromGroupsWithOneLink As IEnumerable(Of LinkViewModel) = groupWithOneLink.Select(Function(group As PotentialSourceGroupViewModel)
                                                                                                           Return _linkFactory.Create(group.LinkViewModels.First().Link, Me)
                                                                                                       End Function)
            ObservableChildren.RemoveRange(groupWithOneLink)
            groupWithOneLink.ForEach(Sub(vm As PotentialSourceGroupViewModel)
                                         vm.Dispose()
                                     End Sub)
            ObservableChildren.AddRange(linksFromGroupsWithOneLink)
            ' Groups that lost all their links are dropped from the tree.
            Dim groupsWithoutLink As List(Of PotentialSourceGroupViewModel) = ObservableChildren.OfType(Of PotentialSourceGroupViewModel)().Where(Function(group As PotentialSourceGroupViewModel) group.IsEmpty()).ToList()
            ObservableChildren.RemoveRange(groupsWithoutLink)
            Me.UpdateCounter()
        End Sub

        ''' <summary>
        ''' Re-queries the repository with the current filter and reconciles the children against
        ''' the result.
        ''' </summary>
        Public Sub UpdateLinkViewModels() Implements IIssueTypeViewModel.UpdateLinkViewModels
            RefreshContent(GetFilteredLinkWithAssociatedSlidesWithCorrectIssueType())
        End Sub

        ''' <summary>
        ''' Both Where calls are deferred, so the repository and the filter are evaluated when the
        ''' caller enumerates the result.
        ''' </summary>
        Private Function GetFilteredLinkWithAssociatedSlidesWithCorrectIssueType() As IEnumerable(Of LinkWithAssociatedSlide)
            Dim links As IEnumerable(Of LinkWithAssociatedSlide) = _cachingLinkRepository.GetAllLinks().Where(Function(link As LinkWithAssociatedSlide) link.Status = IssueType)
            Dim linksMatchFilter As IEnumerable(Of LinkWithAssociatedSlide) = links.Where(Function(link As LinkWithAssociatedSlide) _activeFilter.IsValid(link))
            Return linksMatchFilter
        End Function

        ''' <summary>
        ''' Reconciles against the existing children instead of rebuilding them, so view models that
        ''' still apply are updated in place and keep their state.
        ''' </summary>
        Public Sub RefreshContent(newLinks As IEnumerable(Of LinkWithAssociatedSlide)) Implements IIssueTypeViewModel.RefreshContent

            ' Materialises the sequence once, so a lazy repository query is evaluated a single
            ' time before grouping.
            Dim newLinksCopy As List(Of LinkWithAssociatedSlide) = newLinks.ToList()

            ' Links the source comparer considers equal share a grouping keyed by the first such
            ' link. For example, A and B from one source plus C alone give a group [A, B] and a
            ' single C.
            Dim linkGroups As List(Of IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide)) =
                newLinksCopy.GroupBy(Function(link As LinkWithAssociatedSlide) link,
                                     New LinkWithAssociatedSlideSourceComparer()).ToList()
            ' New potential source groups
            Dim newPotentialSourceGroups As List(Of IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide)) = linkGroups.Where(Function(linkGroup As IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide)) linkGroup.Count > 1).ToList()
            ' Old potential source groups
            Dim oldPotentialSourceGroups As List(Of PotentialSourceGroupViewModel) = ObservableChildren.OfType(Of PotentialSourceGroupViewModel).ToList()
            ' New single links
            Dim newSingleLinks As Dictionary(Of String, LinkWithAssociatedSlide) = linkGroups.Except(newPotentialSourceGroups).
                              SelectMany(Of LinkWithAssociatedSlide)(Function(linkGroup As IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide))
                                                                         ' ToDictionary throws if two single links share an
                                                                         ' Id, so Ids must be unique among the ungrouped
                                                                         ' links.
                                                                         Return linkGroup.ToList()
                                                                     End Function).
                              ToDictionary(Function(link As LinkWithAssociatedSlide) link.Id)
            ' Old single links
            Dim oldSingleLinksId As Dictionary(Of String, LinkViewModel) = ObservableChildren.OfType(Of LinkViewModel)() _
                                                                                  .ToDictionary(Function(link As LinkViewModel) link.Id)
            ' Snapshot taken before any changes, because the updates below modify
            ' ObservableChildren while this list is used for the removal pass. Groups are
            ' reconciled before single links.
            Dim oldSingleLinks As List(Of LinkViewModel) = ObservableChildren.OfType(Of LinkViewModel)().ToList()
            UpdatePotentialSourceGroupVMs(newPotentialSourceGroups, oldPotentialSourceGroups)
            UpdateSingleLinks(oldSingleLinksId, oldSingleLinks, newSingleLinks)
            ' An issue type with no visible links hides itself; this uses the children as they are
            ' after both reconciliation steps.
            IsVisible = GetVisibleLinkViewModels().Any()
            UpdateCounter()
        End Sub

        ''' <summary>
        ''' Matches old and new groups by comparing each old group's SourcesInfo with the
        ''' PotentialSourcesInfo of the new grouping's first link. Matches are refreshed in place,
        ''' unmatched new groupings are added, and unmatched old groups are removed.
        ''' </summary>
        Private Sub UpdatePotentialSourceGroupVMs(newPotentialSourceGroups As List(Of IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide)),
                                                 oldPotentialSourceGroups As List(Of PotentialSourceGroupViewModel))
            For Each newGroup As IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide) In newPotentialSourceGroups
                Dim matchingOldGroupVM As PotentialSourceGroupViewModel = oldPotentialSourceGroups.FirstOrDefault(Function(oldGroupVM As PotentialSourceGroupViewModel)
                                                                                                                      Return SourceInfo.AreEqual(oldGroupVM.SourcesInfo, newGroup.ToList().First().PotentialSourcesInfo)
                                                                                                                  End Function)
                If matchingOldGroupVM IsNot Nothing Then
                    matchingOldGroupVM.RefreshContent(newGroup.ToList())
                Else
                    ObservableChildren.Add(GetITreeViewItemViewModelFrom(newGroup))
                End If
            Next
            ' The second pass uses the same equality test in reverse, so an old group survives
            ' only if some new grouping has equal source info.
            For Each oldGroupVM As PotentialSourceGroupViewModel In oldPotentialSourceGroups
                Dim matchingNewGroup As IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide) = newPotentialSourceGroups.FirstOrDefault(Function(newGroup As IGrouping(Of LinkWithAssociatedSlide, LinkWithAssociatedSlide))
                                                                                                                                                      Return SourceInfo.AreEqual(oldGroupVM.SourcesInfo, newGroup.ToList.First.PotentialSourcesInfo)
                                                                                                                                                  End Function)
                If matchingNewGroup Is Nothing Then
                    ObservableChildren.Remove(oldGroupVM)
                End If
            Next
            ' A matched group can be left empty by its own RefreshContent, so empty groups are
            ' swept out at the end.
            Dim groupsWithoutLink As List(Of PotentialSourceGroupViewModel) = ObservableChildren.OfType(Of PotentialSourceGroupViewModel)().Where(Function(group As PotentialSourceGroupViewModel) group.IsEmpty()).ToList
            ObservableChildren.RemoveRange(groupsWithoutLink)
        End Sub

        ''' <summary>
        ''' Keyed by link Id: an Id present in both old and new sets is updated in place, a new Id
        ''' gets a new view model, and an old Id missing from the new single links is removed and
        ''' disposed. This also drops a link that has just moved into a group.
        ''' </summary>
        Private Sub UpdateSingleLinks(oldSingleLinksId As Dictionary(Of String, LinkViewModel),
                                      oldSingleLinks As List(Of LinkViewModel),
                                      newSingleLinks As Dictionary(Of String, LinkWithAssociatedSlide))
            newSingleLinks.Values.ForEach(Sub(newLink As LinkWithAssociatedSlide)
                                              If oldSingleLinksId.ContainsKey(newLink.Id) Then
                                                  oldSingleLinksId(newLink.Id).Update(newLink)
                                              Else
                                                  AddNewLinkViewModel(newLink)
                                              End If
                                          End Sub)
            oldSingleLinks.Where(Function(linkVM As LinkViewModel) Not newSingleLinks.ContainsKey(linkVM.Id)) _
                          .ForEach(Sub(linkVM As LinkViewModel)
                                       RemoveLinkViewModel(linkVM)
                                   End Sub)
        End Sub

        ''' <summary>
        ''' The new link inherits the node's current selection, so a link that appears under a
        ''' selected issue type shows as selected too.
        ''' </summary>
        Private Sub AddNewLinkViewModel(link As LinkWithAssociatedSlide)
            Dim linkViewModel As LinkViewModel = _linkFactory.Create(link, Me)
            linkViewModel.IsSelected = Me.IsSelected
            ObservableChildren.Add(linkViewModel)
        End Sub

        ''' <summary>
        ''' Removed from the tree before disposal, so the view never holds a disposed item.
        ''' </summary>
        Private Sub RemoveLinkViewModel(linkViewModelToRemove As LinkViewModel)
            ObservableChildren.Remove(linkViewModelToRemove)
            linkViewModelToRemove.Dispose()
        End Sub

        ''' <summary>
        ''' Casts every child to IDisposable, so each child type must implement it or CType throws
        ''' InvalidCastException.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If ObservableChildren Is Nothing Then Exit Sub
            ObservableChildren.ForEach(Sub(linkViewModel As ITreeViewItemViewModel)
                                           CType(linkViewModel, IDisposable).Dispose()
                                       End Sub)
        End Sub

        ''' <summary>
        ''' Orders issue types by Name with String.CompareTo; obj must be an IIssueTypeViewModel,
        ''' otherwise TryCast yields Nothing and reading Name throws.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim issueTypeViewModel As IIssueTypeViewModel = TryCast(obj, IIssueTypeViewModel)
            Return Me.Name.CompareTo(issueTypeViewModel.Name)
        End Function

    End Class

End Namespace
