' Keeps one issue-type node of the issues page in step with the cached link repository by holding
' view models for the links whose status equals IssueType and which pass the active filter.
' RefreshContent reconciles that private collection against a fresh query by Id: it updates
' matches, creates new ones through the factory, and removes and disposes the rest. Children is a
' collection view built over the same collection, so additions and removals reach the bound view
' directly. Selection, expansion, hover and every collection change recompute LinkCount from the
' currently visible links.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkCount
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container
Public Class IssueTypeViewModel
    Inherits NotifyPropertyChangedBase
    Implements IIssueTypeViewModel

#Region "Members"

    ''' <summary> Factory to create LinkViewModels</summary>
    Private ReadOnly _linkFactory As ILinkFactory

    ''' <summary> Link repository containing business data.</summary>
    Private ReadOnly _cachingLinkRepository As ICachingLinkRepository

    ''' <summary> Active filter associated to this view model.</summary>
    Private _activeFilter As IFilter
#End Region

#Region "Public properties and events"

    Public Event SelectionChanged As IIssueTypeViewModel.SelectionChangedEventHandler Implements IIssueTypeViewModel.SelectionChanged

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
            Return Me.GetDepth()
        End Get
    End Property

    Public ReadOnly Property IssueType As LinkWithAssociatedSlide.UpdateStatus Implements IIssueTypeViewModel.IssueType

    Public ReadOnly Property LinkCount As LinksCounterViewModel = New LinksCounterViewModel(LinksCounterDisplayStyle.Red) Implements IIssueTypeViewModel.LinkCount

    Private ReadOnly Property LinkViewModels As ObservableCollection(Of LinkViewModel) = New ObservableCollection(Of LinkViewModel)

    Public Property IsLastItem As Boolean Implements IIssueTypeViewModel.IsLastItem

    Public ReadOnly Property ParentNode As ITreeNode(Of ICollectionView) Implements IIssueTypeViewModel.ParentNode

    Public ReadOnly Property Children As ICollectionView Implements IIssueTypeViewModel.Children

    Public ReadOnly Property NumberOfVisibleLinks As Integer Implements IIssueTypeViewModel.NumberOfVisibleLinks
        Get
            ' Counts only links whose own IsVisible is true, so five held links with two hidden by
            ' the filter give 3.
            Return LinkViewModels.Cast(Of LinkViewModel)().Count(Function(linkViewModel) linkViewModel.IsVisible)
        End Get
    End Property

    Public Property IsVisible As Boolean Implements IIssueTypeViewModel.IsVisible
        Get
            Return _isVisible
        End Get
        Set(value As Boolean)
            ' Returning early on an unchanged value avoids raising a property-change notification
            ' that changes nothing.
            If _isVisible = value Then Return
            _isVisible = value
            Me.NotifyPropertyChanged("IsVisible")
        End Set
    End Property

    ''' <summary>Whether this issue type view model is visible or not.</summary>
    Private _isVisible As Boolean = True

    Public Sub ApplyFilter(filter As IFilter) Implements IIssueTypeViewModel.ApplyFilter
        ' The filter must be stored first, because GetValidLinkWithAssociatedSlides reads
        ' _activeFilter when RefreshContent enumerates it.
        _activeFilter = filter
        LinkViewModels.ForEach(Sub(vm) vm.ApplyFilter(filter))
        ' Reconciling against the repository with the new filter removes and disposes links that
        ' no longer pass, rather than only hiding them.
        RefreshContent(GetValidLinkWithAssociatedSlides())
    End Sub

    Public Property IsSelected As Boolean Implements IIssueTypeViewModel.IsSelected
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            ' Unlike the other setters there is no unchanged-value check, so every assignment
            ' pushes the value to all held links, notifies, raises SelectionChanged and recounts.
            _isSelected = value
            LinkViewModels.ForEach(Sub(linkViewModel) linkViewModel.IsSelected = value)
            Me.NotifyPropertyChanged("IsSelected")
            RaiseEvent SelectionChanged(_isSelected)
            UpdateCounters()
        End Set
    End Property

    ''' <summary>Whether this node is selected or not.</summary>
    Private _isSelected As Boolean

    Public Function GetVisibleLinkViewModels() As IEnumerable(Of LinkViewModel) Implements IIssueTypeViewModel.GetVisibleLinkViewModels
        Return LinkViewModels.Where(Function(linkViewModel) linkViewModel.IsVisible)
    End Function

    Public Function IsEmpty() As Boolean Implements IIssueTypeViewModel.IsEmpty
        Return Not LinkViewModels.Any
    End Function

    Public Property IsExpanded As Boolean Implements IIssueTypeViewModel.IsExpanded
        Get
            Return _isExpanded
        End Get
        Set(value As Boolean)
            If _isExpanded = value Then Return
            _isExpanded = value
            Me.NotifyPropertyChanged("IsExpanded")
            UpdateCounters()
        End Set
    End Property

    ''' <summary>Whether this IssueTypeViewModel is expanded or not.</summary>
    Private _isExpanded As Boolean

    Public Property IsHovered As Boolean Implements IIssueTypeViewModel.IsHovered
        Get
            Return _isHovered
        End Get
        Set(value As Boolean)
            If _isHovered = value Then Return
            _isHovered = value
            Me.NotifyPropertyChanged("IsHovered")
            UpdateCounters()
        End Set
    End Property

    ''' <summary>Whether this IssueTypeViewModel is hovered or not by mouse cursor.</summary>
    Private _isHovered As Boolean

    Private Sub UpdateCounters()
        ' LinkCount is the displayed badge, so any change to visibility or to the collection must
        ' pass through here for the number to stay current.
        LinkCount.NumberOfLinks = NumberOfVisibleLinks
    End Sub

#End Region

#Region "Constructor/Dispose"

    ''' <summary>Creates a new <see cref="IssueTypeViewModel"/>.</summary>
    Public Sub New(issueType As LinkWithAssociatedSlide.UpdateStatus, _
                   linkFactory As ILinkFactory, _
                   parentNode As ITreeNode(Of ICollectionView), _
                   cachingLinkRepository As ICachingLinkRepository, _
                   activeFilter As IFilter)
        Me.IssueType = issueType
        _linkFactory = linkFactory
        _cachingLinkRepository = cachingLinkRepository
        _activeFilter = activeFilter
        _ParentNode = parentNode
        ' The view wraps LinkViewModels itself, so it must be created after the collection and
        ' never pointed at a replaced instance.
        Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(LinkViewModels)
        ' Each add or remove, including those made during RefreshContent, refreshes the counter.
        AddHandler LinkViewModels.CollectionChanged, Sub() UpdateCounters()
    End Sub

    ''' <summary>Removes links from this issue type and destroys corresponding dependencies.</summary>
    Public Sub RemoveLinkViewModels(links As List(Of LinkWithAssociatedSlide)) Implements IIssueTypeViewModel.RemoveLinkViewModels
        ' Ids are grouped rather than keyed singly, so every held view model sharing an Id is
        ' removed together.
        Dim linksById As Dictionary(Of String, List(Of LinkViewModel)) = LinkViewModels.ToDictionaryGroup(Function(link) link.Id)
        ' Dictionary.Item throws KeyNotFoundException when a passed link's Id is not held by this
        ' node, so callers should only pass links known to belong here.
        links.SelectMany(Function(link) linksById.Item(link.Id)) _
             .ForEach(Sub(linkViewModelToRemove)
                          LinkViewModels.Remove(linkViewModelToRemove)
                          linkViewModelToRemove.Dispose()
                      End Sub)
    End Sub

    Public Sub UpdateLinkViewModels() Implements IIssueTypeViewModel.UpdateLinkViewModels
        RefreshContent(GetValidLinkWithAssociatedSlides())
    End Sub

    Private Function GetValidLinkWithAssociatedSlides() As IEnumerable(Of LinkWithAssociatedSlide)
        ' The query is deferred; the repository and filter are read only when RefreshContent
        ' materialises it.
        Return _
            _cachingLinkRepository.GetAllLinks() _
                                  .Where(Function(link) link.Status = IssueType) _
                                  .Where(Function(link) _activeFilter.IsValid(link))
    End Function

    Public Sub RefreshContent(newLinks As IEnumerable(Of LinkWithAssociatedSlide)) Implements IIssueTypeViewModel.RefreshContent

        ' Materialised once because the sequence is walked twice, first to update or add and then
        ' to build the keep set.
        Dim linksWithAssociatedSlides As List(Of LinkWithAssociatedSlide) = newLinks.ToList()

        ' ToDictionary throws ArgumentException if two held view models share an Id, so this path
        ' expects unique Ids. For example, held A and B with new B and C update B, add C and then
        ' remove A.
        Dim linkViewModelsById As Dictionary(Of String, LinkViewModel) = _
            LinkViewModels.ToDictionary(Function(linkVM) linkVM.Id, Function(linkVM) linkVM)

        For Each link In linksWithAssociatedSlides
            If linkViewModelsById.ContainsKey(link.Id) Then
                'Already exists => only update data
                linkViewModelsById.Item(link.Id).Update(link)
            Else
                AddNewLinkViewModel(link)
            End If
        Next

        'Delete old linkViewModels that are not present in the newLinks
        Dim linksWithAssociatedSlidesById As Dictionary(Of String, LinkWithAssociatedSlide) = _
            linksWithAssociatedSlides.ToDictionary(Function(linkVM) linkVM.Id, Function(linkVM) linkVM)

        Dim linksViewModelToRemove As List(Of LinkViewModel) = _
            LinkViewModels.Where(Function(link) Not linksWithAssociatedSlidesById.ContainsKey(link.Id)).ToList
        linksViewModelToRemove.ForEach(Sub(link) RemoveLinkViewModel(link))

        ' Hides the whole node when no held link is visible, including when the repository returns
        ' nothing for this issue type.
        IsVisible = GetVisibleLinkViewModels.Any
    End Sub

    Private Sub AddNewLinkViewModel(link As LinkWithAssociatedSlide)
        Dim linkViewModel As LinkViewModel = _linkFactory.Create(link, Me)
        ' A new link inherits the node's selection so it matches its siblings when created under a
        ' selected node.
        linkViewModel.IsSelected = IsSelected
        LinkViewModels.Add(linkViewModel)
    End Sub

    Private Sub RemoveLinkViewModel(linkViewModelToRemove As LinkViewModel)
        ' Removal comes before Dispose, so the collection-change handler and the view never see a
        ' disposed item still in the collection.
        LinkViewModels.Remove(linkViewModelToRemove)
        linkViewModelToRemove.Dispose()
    End Sub

    Public Sub Dispose() Implements IIssueTypeViewModel.Dispose
        ' Dispose only disposes each held link; the collection keeps its items afterwards.
        If LinkViewModels Is Nothing Then Return
        LinkViewModels.ForEach(Sub(linkViewModel) linkViewModel.Dispose())
    End Sub

#End Region

#Region "Equality"

    Public Function CompareTo(obj As Object) As Integer Implements IIssueTypeViewModel.CompareTo
        Dim that As IIssueTypeViewModel = TryCast(obj, IIssueTypeViewModel)
        ' Ordering between nodes is by display Name, using String.CompareTo, which compares with
        ' the current culture.
        Return Me.Name.CompareTo(that.Name)
    End Function

#End Region

End Class
End Namespace
