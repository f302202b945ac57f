' Wraps one PowerPoint slide as a tree node that owns the link view models created through the
' injected factory, and keeps the slide's name, number, visibility, selection and counter badges
' in step with those links. Selection flows both ways: setting IsSelected pushes the value down to
' visible links without per-link events, while each link's LinkSelectionChanged bubbles back up
' through OnLinkLinkSelectionChanged. Changes to the link collection, filter, expansion, hover or
' selection end in RecomputeAndUpdateCounters, which derives both badges from the links' statuses.
' Children is a live-sorting collection view over LinkViewModels.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkCount
Imports LorviLin.Common.Wpf.WindowsTemplate.Views
Imports LorviLin.Common.Language
Imports LorviLin.Common.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExcelLinkManager.UpdatePage.SlidesView

    ''' <summary>
    ''' View model that wraps a slide native object and manages its links
    ''' It should be used in conjunction with ScreenTreeView
    ''' </summary>
    Public Class SlideViewModel
        Inherits NotifyPropertyChangedBase
        Implements IComparable
        Implements ITreeViewItemViewModel

        ''' <summary>
        ''' Used by AddLinkViewModel; each created link view model receives this slide as its
        ''' parent.
        ''' </summary>
        Private ReadOnly _linkFactory As ILinkFactory

        ''' <summary>
        ''' Raised with the slide's resulting selection state, whether the change came from the
        ''' slide itself or from one of its links.
        ''' </summary>
        Public Event LinkSelectionChanged(selected As Boolean)

        Public Sub New(nativeSlide As Slide, linkFactory As ILinkFactory, parentNode As ITreeNode(Of ICollectionView))
            _NativeSlide = nativeSlide
            _linkFactory = linkFactory
            _ParentNode = parentNode
            _LinkViewModels = New ObservableCollection(Of LinkViewModel)
            ' LinkViewModels must exist before this call because the counters read it; the
            ' collection is still empty here, so UpdateStatus evaluates to UpdatedSuccessfully,
            ' since All is True on an empty sequence.
            RecomputeAndNotifyAllSlideProperties()

            _Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(LinkViewModels)
            ' From here on every add or remove in the collection refreshes the counters.
            AddHandler LinkViewModels.CollectionChanged, Sub() RecomputeAndUpdateCounters()
        End Sub

        Public ReadOnly Property NativeSlide As Slide

        Private _slideName As String
        Public Property SlideName As String
            Get
                Return _slideName
            End Get
            Private Set(value As String)
                ' The equality guard keeps a recompute with an unchanged title from raising
                ' PropertyChanged.
                If value = _slideName Then Return
                _slideName = value
                NotifyPropertyChanged("SlideName")
            End Set
        End Property

        Private _slideIsUntitled As Boolean
        ''' <summary>
        ''' True when the displayed title equals the localized untitled-slide text; written by
        ''' RecomputeAndNotifySlideName.
        ''' </summary>
        Public Property SlideIsUntitled As Boolean
            Get
                Return _slideIsUntitled
            End Get
            Set(value As Boolean)
                If value = _slideIsUntitled Then Return
                _slideIsUntitled = value
                NotifyPropertyChanged("SlideIsUntitled")
            End Set
        End Property

        Private _slideNumber As Integer
        Public Property SlideNumber As Integer
            Get
                Return _slideNumber
            End Get
            Private Set(value As Integer)
                If (value = _slideNumber) Then Return
                _slideNumber = value
                NotifyPropertyChanged("SlideNumber")
            End Set
        End Property

        ''' <summary>
        ''' Badge view models whose values are written only by RecomputeAndUpdateCounters.
        ''' </summary>
        Public ReadOnly Property ErrorCount As New IssuesCounterViewModel
        Public ReadOnly Property LinkCount As New LinksCounterViewModel

        Public ReadOnly Property LinkViewModels As ObservableCollection(Of LinkViewModel)

        Public ReadOnly Property ParentNode As ITreeNode(Of ICollectionView) Implements ITreeViewItemViewModel.ParentNode
        Public Property IsLastItem As Boolean Implements ITreeViewItemViewModel.IsLastItem

        Public ReadOnly Property Depth As Integer Implements ITreeViewItemViewModel.Depth
            Get
                ' Computed on each read from the parent chain, not cached.
                Return TreeNodeHelper.GetDepth(Me)
            End Get
        End Property
        Public ReadOnly Property Children As ICollectionView Implements ITreeViewItemViewModel.Children

        Private _isVisible As Boolean = True
        Public Property IsVisible As Boolean Implements ITreeViewItemViewModel.IsVisible
            Get
                Return _isVisible
            End Get
            Set(Value As Boolean)
                If _isVisible = Value Then Return
                _isVisible = Value
                NotifyPropertyChanged("IsVisible")
            End Set
        End Property


        Private _isSelected As Boolean
        Public Property IsSelected As Boolean Implements ITreeViewItemViewModel.IsSelected
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If (_isSelected = value) Then Return
                ' The setter does not assign _isSelected itself; the called method stores it,
                ' pushes it to visible links and notifies, so the event below fires once for the
                ' slide instead of once per link.
                SetSelectionOnLinksWithoutRaisingSelectionChangedForEachLink(value)
                RaiseEvent LinkSelectionChanged(IsSelected)
            End Set
        End Property


        Private _isExpanded As Boolean
        Public Property IsExpanded As Boolean Implements ITreeViewItemViewModel.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set(Value As Boolean)
                If _isExpanded = Value Then Return

                _isExpanded = Value
                NotifyPropertyChanged("IsExpanded")
                RecomputeAndUpdateCounters()
            End Set
        End Property

        Private _isHovered As Boolean
        Public Property IsHovered As Boolean
            Get
                Return _isHovered
            End Get
            Set(Value As Boolean)
                If _isHovered = Value Then Return

                _isHovered = Value
                NotifyPropertyChanged("IsHovered")
                ' Hover is one of the inputs to the link badge's display style, so the badge is
                ' recomputed.
                RecomputeAndUpdateCounters()
            End Set
        End Property

        ''' <summary>
        ''' Precedence: if every link is SuccessfullyUpdated (including no links), the slide is
        ''' UpdatedSuccessfully; otherwise, if any link whose status is not NotUpdated had issues,
        ''' it is UpdatedWithIssues; else NotUpdated. Example: one successful, one NotUpdated and
        ''' one updated with issues gives UpdatedWithIssues; if the issue link were NotUpdated
        ''' instead, the result is NotUpdated. Re-evaluated on every read.
        ''' </summary>
        Private ReadOnly Property UpdateStatus As UpdateStatusContainer
            Get
                If LinkViewModels.All(Function(linkViewModel)
                                          Return linkViewModel.Status = LinkWithAssociatedSlide.UpdateStatus.SuccessfullyUpdated
                                      End Function) Then
                    Return UpdateStatusContainer.UpdatedSuccessfully
                ElseIf LinkViewModels.Where(Function(linkViewModel) linkViewModel.Status <> LinkWithAssociatedSlide.UpdateStatus.NotUpdated
                                                ).Any(Function(linkViewModel) linkViewModel.HadIssuesWhenUpdating) Then
                    Return UpdateStatusContainer.UpdatedWithIssues
                End If
                Return UpdateStatusContainer.NotUpdated
            End Get
        End Property

        Public Sub ApplyFilter(filter As IFilter) Implements ITreeViewItemViewModel.ApplyFilter
            ' Links are filtered first; the slide then stays visible only if at least one link
            ' survived, so a slide without links becomes hidden.
            LinkViewModels.ForEach(Sub(linkViewModel) linkViewModel.ApplyFilter(filter))
            IsVisible = LinkViewModels.Any(Function(linkViewModel) linkViewModel.IsVisible)
            RecomputeAndUpdateCounters()
        End Sub

        Public Sub SetSelectionOnLinksWithoutRaisingSelectionChangedForEachLink(val As Boolean)
            ' The backing field is written directly so the IsSelected setter is not re-entered;
            ' hidden links keep their previous selection.
            _isSelected = val
            LinkViewModels.Where(Function(linkViewModel) linkViewModel.IsVisible).ForEach(
                Sub(linkViewModel) linkViewModel.SetIsSelectedWithoutRaisingSelectionChanged(val))
            NotifyPropertyChanged("IsSelected")
            RecomputeAndUpdateCounters()
        End Sub

        ''' <summary>
        ''' Creates a LinkViewModel based on the given LinkWithAssociatedSlide and adds it to the LinkViewModels collection
        ''' </summary>
        ''' <param name="link">The given link to add</param>
        Public Sub AddLinkViewModel(link As LinkWithAssociatedSlide)
            Dim linkViewModel As LinkViewModel = _linkFactory.Create(link, Me)
            ' The handler is attached before the selection is copied, so any selection event the
            ' new link raises already reaches this slide.
            AddHandler linkViewModel.LinkSelectionChanged, AddressOf OnLinkLinkSelectionChanged
            linkViewModel.IsSelected = IsSelected
            ' Adding raises CollectionChanged, which refreshes the counters.
            LinkViewModels.Add(linkViewModel)
            ' Only a visible new link can change the slide's visibility, so the check is skipped
            ' for hidden ones.
            If linkViewModel.IsVisible Then UpdateVisibility()
        End Sub

        Public Sub RemoveLinksViewModel(links As List(Of LinkWithAssociatedSlide))
            ' Groups current links by Id so every view model sharing an Id is removed; each Id
            ' passed in must have at least one matching view model, or the dictionary lookup
            ' throws.
            Dim dico As Dictionary(Of String, List(Of LinkViewModel)) = _
                LinkViewModels.GroupBy(Function(link) link.Id, Function(link) link, Function(id, linkVMs) New With {Key .Key = id, Key .Links = linkVMs.ToList}).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Links)
            links.SelectMany(Function(link) dico(link.Id)).ForEach(Sub(linkViewModelToRemove)
                                                                       LinkViewModels.Remove(linkViewModelToRemove)
                                                                       ' Each view model is disposed only after it has left
                                                                       ' the collection.
                                                                       linkViewModelToRemove.Dispose()
                                                                   End Sub)
            UpdateVisibility()
        End Sub

        Public Sub UpdateLinkViewModels(updates As List(Of LinkUpdate))
            ' Requires unique Ids among the current links, and every update's old Id must be
            ' present.
            Dim dico As Dictionary(Of String, LinkViewModel) = LinkViewModels.ToDictionary(
               Function(linkVM) linkVM.Id, Function(linkVM) linkVM)
            For Each linkUpdate As LinkUpdate In updates
                Dim linkViewModel = dico.Item(linkUpdate.OldLinkWithAssociatedSlide?.Id)
                ' The existing view model is updated in place rather than replaced, so its
                ' position, handlers and selection stay attached.
                linkViewModel.Update(linkUpdate.NewLinkWithAssociatedSlide)
            Next
            ' Recomputed once after all updates, since updated links may have changed visibility.
            UpdateVisibility()
        End Sub

        Public Sub RecomputeAndNotifyAllSlideProperties()
            RecomputeAndNotifySlideNumber()
            RecomputeAndNotifySlideName()
            RecomputeAndUpdateCounters()
        End Sub

        Public Sub RecomputeAndNotifySlideNumber()
            ' Read live from the slide object, so it follows slide reordering whenever this is
            ' called.
            SlideNumber = NativeSlide.SlideNumber
        End Sub

        Public Sub RecomputeAndNotifySlideName()
            SlideName = NativeSlide.TitleToDisplay
            SlideIsUntitled = (SlideName = ExcelCommonMessages.ExcelLinkManager.UntitledSlide)
        End Sub


        Public Sub RecomputeAndUpdateCounters()
            ' The error badge is shown only for UpdatedWithIssues, and its count includes only
            ' visible links whose status is an issue.
            If UpdateStatus = UpdateStatusContainer.UpdatedWithIssues Then ErrorCount.Display = IssuesCounterDisplayStyle.Red
            ErrorCount.IsVisible = UpdateStatus = UpdateStatusContainer.UpdatedWithIssues
            ErrorCount.NumberOfIssues = LinkViewModels.Cast(Of LinkViewModel)().Count(
                Function(linkViewModel) linkViewModel.IsVisible AndAlso linkViewModel.Status.IsIssue)
            ' Example: five links with two filtered out gives NumberOfLinks 3, styled from the
            ' update status, selection and hover.
            LinkCount.Display = LinksCounterViewModel.GetDisplayStyleFrom(UpdateStatus, IsSelected, IsHovered, False)
            LinkCount.NumberOfLinks = LinkViewModels.Cast(Of LinkViewModel)().Count(
                Function(linkViewModel) linkViewModel.IsVisible)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only the child link view models are disposed; the collection itself is left in
            ' place.
            If LinkViewModels Is Nothing Then Return
            LinkViewModels.ForEach(Sub(linkViewModel) linkViewModel.Dispose())
        End Sub

        ''' <summary>
        ''' Iimplements Icomparable to do a pure numerical sorting of linkViewModels based on their associated slideNumber
        ''' This is usefull to detect when sorting is needed to trigger CollectionView.Sort
        ''' </summary>
        Public Function CompareTo(otherObj As Object) As Integer Implements IComparable.CompareTo
            ' Any object that is not a SlideViewModel returns 1, so this slide sorts after it; two
            ' slides compare by number, so slide 3 against slide 7 gives a negative result.
            Dim otherAsSlideViewModel = TryCast(otherObj, SlideViewModel)
            If otherAsSlideViewModel Is Nothing Then Return 1
            Return SlideNumber.CompareTo(otherAsSlideViewModel.SlideNumber)
        End Function

        Private Sub OnLinkLinkSelectionChanged(isLinkSelected As Boolean)
            ' One deselected link deselects the slide; a selected link selects it only when every
            ' visible link is now selected. Example: three visible links, two already selected,
            ' the third becomes selected, so the slide turns selected. Notification and event are
            ' raised even when the state is unchanged.
            If Not isLinkSelected Then
                _isSelected = False
            ElseIf Not _isSelected AndAlso AllVisibleLinksViewModelsAreSelected() Then
                _isSelected = True
            End If
            NotifyPropertyChanged("IsSelected")
            RaiseEvent LinkSelectionChanged(IsSelected)
        End Sub

        Private Function AllVisibleLinksViewModelsAreSelected() As Boolean
            ' Returns True when there are no visible links.
            Return LinkViewModels.Where(Function(linkViewModel) linkViewModel.IsVisible).All(
                Function(linkViewModel) linkViewModel.IsSelected)
        End Function

        Private Sub UpdateVisibility()
            ' Same visibility rule as ApplyFilter: visible while at least one link is visible.
            IsVisible = LinkViewModels.Any(Function(linkVm) linkVm.IsVisible)
        End Sub

    End Class

End Namespace
