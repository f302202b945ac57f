' Maintains a slide-grouped tree of link view models for a PowerPoint presentation and keeps it in
' step with a caching link repository. Repository events (links added, removed or updated, refresh
' start, end or failure, loaded) and slide-change events reach handlers wired in the constructor.
' Most of them marshal their work onto the UI thread through the dispatcher and change
' SlideViewModels by grouping links on their native slide. They then reapply the active filter to
' the affected slides and refresh counters. Dispose detaches the handlers and disposes the slide
' view models.
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.LinkItem
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.PowerPoint.UserEvents
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.Async
Imports PowerPointInterop = Microsoft.Office.Interop.PowerPoint

Namespace ExcelExport.ExcelLinkManager.UpdatePage.SlidesView

Public Class SlidesViewLinksViewModelContainer
    Inherits Common.Wpf.NotifyPropertyChangedBase
    Implements ILinksViewModelContainer


    Private ReadOnly _application As PowerPointInterop.Application
    Private ReadOnly _slideChangedEventSource As ISlideChangedEventSource

    Private ReadOnly _mainThreadDispatcher As IThreadDispatcher
    Private ReadOnly _cachingLinkRepository As ICachingLinkRepository
    Private ReadOnly _linkFactory As ILinkFactory

    ''' <summary>
    ''' Starts as an AlwaysValidFilter, so every link passes until Filter is called; whatever is
    ''' stored here is reapplied after each repository change.
    ''' </summary>
    Private _activeFilter As IFilter = New AlwaysValidFilter()


    Public Sub New(mainThreadDispatcher As IThreadDispatcher,
                   cachingLinkRepository As ICachingLinkRepository, linkFactory As ILinkFactory,
                   application As PowerPointInterop.Application, slideChangedEventSource As ISlideChangedEventSource)
        _mainThreadDispatcher = mainThreadDispatcher
        _cachingLinkRepository = cachingLinkRepository
        _linkFactory = linkFactory
        _application = application
        _slideChangedEventSource = slideChangedEventSource

        ' Built over SlideViewModels, whose initializer has already run, so slides added to that
        ' collection later also appear through Children.
        _Children = Common.Wpf.CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(SlideViewModels)

        ' The repository and slide event source keep references to this container through these
        ' handlers until Dispose calls RemoveHandlers.
        AddHandlers()
    End Sub

    Public Event AskClearFilter() Implements ILinksViewModelContainer.AskClearFilter

    ''' <summary>
    ''' Only raises AskClearFilter and leaves _activeFilter untouched; resetting the filter is up to
    ''' whoever handles the event, for example by calling Filter.
    ''' </summary>
    Public ReadOnly Property ClearFilterCommand As ICommand =
            New ActionCommand(
                Sub()
                    RaiseEvent AskClearFilter()
                End Sub, True,
                "Slides view links container asks to clear filters") Implements ILinksViewModelContainer.ClearFilterCommand

    Public ReadOnly Property ViewType As ViewType = ExcelLinkManager.ViewType.Slides Implements ILinksViewModelContainer.ViewType

    Public ReadOnly Property SlideViewModels As New ObjectModel.ObservableCollection(Of SlideViewModel)

    ''' <summary>
    ''' ParentNode is always Nothing, so this container is the root of the node tree; Show passes Me
    ''' as that root when building a path.
    ''' </summary>
    Public ReadOnly Property ParentNode As Common.Collections.ITreeNode(Of ICollectionView) = Nothing Implements ILinksViewModelContainer.ParentNode

    Public ReadOnly Property Children As ICollectionView Implements ILinksViewModelContainer.Children

    ''' <summary>
    ''' Recomputed on every read by walking all slides' links; nothing is cached, so
    ''' UpdateVisibilityDependantProperties only has to raise the notification.
    ''' </summary>
    Public ReadOnly Property TotalNumberOfVisibleLinks As Integer Implements ILinksViewModelContainer.TotalNumberOfVisibleLinks
        Get
            Return SlideViewModels.SelectMany(Function(slideWithLinks) slideWithLinks.LinkViewModels) _
                    .Where(Function(linkViewModel) linkViewModel.IsVisible).Count()
        End Get
    End Property

    Private _allVisibleNodesAreSelected As Boolean
    ''' <summary>
    ''' The getter returns a cached flag that OnLinkSelectionChanged and
    ''' UpdateVisibilityDependantProperties also write directly, bypassing this setter so selection
    ''' is not pushed back onto the links.
    ''' </summary>
    Public Property AllVisibleNodesAreSelected As Boolean Implements ILinksViewModelContainer.AllVisibleNodesAreSelected

        Get
            Return _allVisibleNodesAreSelected
        End Get
        Set(Value As Boolean)
            _allVisibleNodesAreSelected = Value
            ' Only visible slides are touched, and the suppressing method keeps each link from
            ' raising LinkSelectionChanged, so OnLinkSelectionChanged is not run once per link.
            SlideViewModels.Where(Function(slideViewModel) slideViewModel.IsVisible) _
                            .ForEach(Sub(slideViewModel) slideViewModel.SetSelectionOnLinksWithoutRaisingSelectionChangedForEachLink(Value))
            NotifyPropertyChanged(NameOf(AllVisibleNodesAreSelected))
            NotifyPropertyChanged(NameOf(SelectedVisibleLinks))
        End Set
    End Property

    Private _highlightedNodePath As Common.Collections.NodePath
    Public Property HighlightedNodePath As Common.Collections.NodePath Implements ILinksViewModelContainer.HighlightedNodePath
        Get
            Return _highlightedNodePath
        End Get
        Set
            _highlightedNodePath = Value

            NotifyPropertyChanged(NameOf(HighlightedNodePath))
        End Set
    End Property


    ''' <summary>
    ''' Builds a new list on each read; a link counts only if it is visible, selected and sits on a
    ''' visible slide, and OfType drops items whose runtime type is not LinkViewModel.
    ''' </summary>
    Public ReadOnly Property SelectedVisibleLinks As List(Of LinkViewModel) Implements ILinksViewModelContainer.SelectedVisibleLinks
        Get
            Return SlideViewModels.Where(Function(slideViewModel) slideViewModel.IsVisible) _
                        .SelectMany(Function(slideViewModel) slideViewModel.LinkViewModels) _
                        .Where(Function(linkViewModel) linkViewModel.IsVisible AndAlso linkViewModel.IsSelected) _
                        .OfType(Of LinkViewModel).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Counterpart of DisposeAndRemoveSlideViewModel, which removes this same handler.
    ''' </summary>
    Public Sub AddSlideViewModel(slideViewModel As SlideViewModel)
        SlideViewModels.Add(slideViewModel)

        AddHandler slideViewModel.LinkSelectionChanged, AddressOf OnLinkSelectionChanged
    End Sub


    Private _isRefreshing As Boolean
    ''' <summary>
    ''' Set to True by OnRefreshing and back to False by OnRefreshed or OnExceptionWhileRefreshing.
    ''' </summary>
    Public Property IsRefreshing As Boolean Implements ILinksViewModelContainer.IsRefreshing
        Get
            Return _isRefreshing
        End Get
        Set(value As Boolean)
            _isRefreshing = value
            NotifyPropertiesChanged(NameOf(IsRefreshing))
        End Set
    End Property


    Public Sub Dispose() Implements ILinksViewModelContainer.Dispose
        RemoveHandlers()

        SlideViewModels?.ForEach(Sub(slideViewModel) slideViewModel.Dispose())
    End Sub

    ''' <summary>
    ''' Replaces the filter, reapplies it to every slide and then recomputes the cached all-selected
    ''' flag.
    ''' </summary>
    Public Sub Filter(newfilter As IFilter) Implements ILinksViewModelContainer.Filter
        _activeFilter = newfilter

        ApplyFilterAndUpdateVisibilityDependantProperties()
    End Sub

    Public Sub Show(treeNode As Common.Collections.ITreeNode(Of ICollectionView)) Implements ILinksViewModelContainer.Show
        ' Stores the path from this root to the given node; the property notification lets bound
        ' views react to the new highlight.
        HighlightedNodePath = Common.Collections.TreeNodeHelper.GetTreeNodePath(treeNode, Me)
    End Sub

    ''' <summary>
    ''' Each subscription here has a matching RemoveHandler in RemoveHandlers; adding an event here
    ''' needs the matching removal there.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler _cachingLinkRepository.LinksAdded, AddressOf AddLinksInSlideViewModels
        AddHandler _cachingLinkRepository.LinksRemoved, AddressOf RemoveLinksInSlideViewModelsAndFilter
        AddHandler _cachingLinkRepository.LinksUpdated, AddressOf UpdateLinksInSlideViewModels
        AddHandler _cachingLinkRepository.Refreshed, AddressOf OnRefreshed
        AddHandler _cachingLinkRepository.ExceptionWhileRefreshing, AddressOf OnExceptionWhileRefreshing
        AddHandler _cachingLinkRepository.Refreshing, AddressOf OnRefreshing
        AddHandler _cachingLinkRepository.Loaded, AddressOf OnLoaded

        AddHandler _slideChangedEventSource.SlideChanged, AddressOf OnSlideChanged
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler _cachingLinkRepository.LinksAdded, AddressOf AddLinksInSlideViewModels
        RemoveHandler _cachingLinkRepository.LinksRemoved, AddressOf RemoveLinksInSlideViewModelsAndFilter
        RemoveHandler _cachingLinkRepository.LinksUpdated, AddressOf UpdateLinksInSlideViewModels
        RemoveHandler _cachingLinkRepository.Refreshed, AddressOf OnRefreshed
        RemoveHandler _cachingLinkRepository.ExceptionWhileRefreshing, AddressOf OnExceptionWhileRefreshing
        RemoveHandler _cachingLinkRepository.Refreshing, AddressOf OnRefreshing
        RemoveHandler _cachingLinkRepository.Loaded, AddressOf OnLoaded

        RemoveHandler _slideChangedEventSource.SlideChanged, AddressOf OnSlideChanged
    End Sub


    Private Sub OnLoaded(size As Integer)
        ' Runs on the calling thread; only the property recompute below is dispatched. The match
        ' against the active window's first selected slide is by reference (Is).
        Dim currentSlide As PowerPointInterop.Slide = _application.ActiveWindow.Selection.SaferSlides().FirstOrDefault()
        Dim currentSlideInLinks As SlideViewModel = SlideViewModels.FirstOrDefault(Function(slideVm) slideVm.NativeSlide Is currentSlide)
        If currentSlideInLinks IsNot Nothing Then
            currentSlideInLinks.IsExpanded = True
        End If

        DispatchOnUIThread(Sub() SlideViewModels.ForEach(Sub(slideViewModel) slideViewModel.RecomputeAndNotifyAllSlideProperties()))
    End Sub

    ''' <summary>
    ''' Slide view models are created on demand, and slideScope gets one entry per link. For
    ''' example, three links on slide A and one on B give A, A, A, B, which Distinct reduces to A,
    ''' B, so only those two slides are refiltered.
    ''' </summary>
    Private Sub AddLinksInSlideViewModels(links As IList(Of LinkWithAssociatedSlide))
        DispatchOnUIThread(Sub()
                               Dim slideScope As New List(Of SlideViewModel)()

                               For Each link In links
                                   Dim destinationSlideViewModel As SlideViewModel = GetOrCreateSlideViewModel(link.NativeSlide)
                                   destinationSlideViewModel.AddLinkViewModel(link)

                                   slideScope.Add(destinationSlideViewModel)
                               Next

                               slideScope = slideScope.Distinct.ToList()

                               FilterAndUpdateSlidesCounter(slideScope)
                           End Sub)
    End Sub

    Private Function GetOrCreateSlideViewModel(slide As PowerPointInterop.Slide) As SlideViewModel
        ' Slides are matched by reference identity; a new view model gets Me as its container and
        ' is subscribed through AddSlideViewModel.
        Dim destinationSlideViewModel As SlideViewModel = SlideViewModels.FirstOrDefault(Function(slideViewModel) slideViewModel.NativeSlide Is slide)
        Dim createNewSlideViewModel As Boolean = destinationSlideViewModel Is Nothing

        If createNewSlideViewModel Then
            destinationSlideViewModel = New SlideViewModel(slide, _linkFactory, Me)
            AddSlideViewModel(destinationSlideViewModel)
        End If

        Return destinationSlideViewModel
    End Function

    Private Sub RemoveLinksInSlideViewModelsAndFilter(links As IList(Of LinkWithAssociatedSlide))
        DispatchOnUIThread(Sub()
                                ' RemoveLinkInSlideViewModels is a lazy iterator; ToList forces it
                                ' to run inside this UI-thread action, and without it no link
                                ' would be removed.
                                Dim slideScope = RemoveLinkInSlideViewModels(links).ToList

                                FilterAndUpdateSlidesCounter(slideScope)
                            End Sub)
    End Sub

    ''' <summary>
    ''' Removes the slide from the collection first, then unsubscribes, then disposes it.
    ''' </summary>
    Private Sub DisposeAndRemoveSlideViewModel(destinationSlideViewModel As SlideViewModel)
        SlideViewModels.Remove(destinationSlideViewModel)

        RemoveHandler destinationSlideViewModel.LinkSelectionChanged, AddressOf OnLinkSelectionChanged

        destinationSlideViewModel.Dispose()
    End Sub

    Private Sub UpdateLinksInSlideViewModels(updates As IList(Of LinkUpdate))
        DispatchOnUIThread(Sub()
                                ' An update with no old link is treated as a fresh addition. For
                                ' example, u1 (old Nothing) goes through
                                ' AddLinksInSlideViewModels, while u2 (old link present, new link
                                ' on slide A) is applied to A's view model.
                                Dim updatedLinks = updates.Where(Function(update) update.OldLinkWithAssociatedSlide IsNot Nothing).ToList()

                                ' AddLinksInSlideViewModels dispatches again from inside this
                                ' action, so whether those additions happen inline or later
                                ' depends on the dispatcher.
                                AddLinksInSlideViewModels(updates.Except(updatedLinks).Select(Function(update) update.NewLinkWithAssociatedSlide).ToList())

                                ' Each updated link's new slide must already have a view model,
                                ' otherwise First inside GroupUpdateBySlides throws.
                                Dim slideScope = GroupUpdateBySlides(updatedLinks).ToList()

                                FilterAndUpdateSlidesCounter(slideScope)
                            End Sub)
    End Sub

    Private Sub OnSlideChanged(lastSlide As PowerPointInterop.Slide)
        DispatchOnUIThread(Sub()
                                ' Numbers are recomputed for every slide, while the name is
                                ' recomputed only for the slide passed in.
                                SlideViewModels.ForEach(Sub(svm) svm.RecomputeAndNotifySlideNumber())
                                Call RecomputeAndNotifySlideName(lastSlide)
                            End Sub)
    End Sub
    ''' <summary>
    ''' Returns early for a null or deleted slide; matching is by SlideID rather than by reference,
    ''' and SingleOrDefault throws if two view models share an ID.
    ''' </summary>
    Private Sub RecomputeAndNotifySlideName(lastSlide As PowerPointInterop.Slide)
        If lastSlide Is Nothing Then Return
        If Not lastSlide.StillExists Then Return

        Dim lastSlideId = lastSlide.SlideID
        Dim listedSlide = SlideViewModels.SingleOrDefault(Function(svm) svm.NativeSlide.SlideID = lastSlideId)

        If listedSlide Is Nothing Then Return

        listedSlide.RecomputeAndNotifySlideName()
    End Sub


    ''' <summary>
    ''' Any deselection clears the flag at once. A selection sets it only when every visible slide
    ''' is selected, and the full scan is skipped when the flag is already True. The properties are
    ''' notified either way.
    ''' </summary>
    Private Sub OnLinkSelectionChanged(slideIsSelected As Boolean)
        If slideIsSelected = False Then
            _allVisibleNodesAreSelected = False
        ElseIf _allVisibleNodesAreSelected = False AndAlso AllVisibleSlideViewModelsAreSelected() Then
            _allVisibleNodesAreSelected = True
        End If

        NotifyPropertiesChanged(NameOf(AllVisibleNodesAreSelected), NameOf(SelectedVisibleLinks))
    End Sub

    Private Sub OnRefreshing()
        IsRefreshing = True
    End Sub

    Private Sub OnRefreshed(size As Integer)
        ' Filtering runs on the calling thread. IsRefreshing is cleared right after the recompute
        ' is queued, possibly before that dispatched work has run.
        ApplyFilterAndUpdateVisibilityDependantProperties()

        DispatchOnUIThread(Sub() SlideViewModels.ForEach(Sub(slideViewModel) slideViewModel.RecomputeAndNotifyAllSlideProperties()))

        IsRefreshing = False
    End Sub

    ''' <summary>
    ''' Only the impacted slides are refiltered, and their counters are recomputed after the new
    ''' filter result is in place.
    ''' </summary>
    Private Sub FilterAndUpdateSlidesCounter(impactedSlides As List(Of SlideViewModel))
        ApplyFilterAndUpdateVisibilityDependantProperties(impactedSlides)

        impactedSlides.ForEach(Sub(slideViewModel) slideViewModel.RecomputeAndUpdateCounters())
    End Sub

    ''' <summary>
    ''' The exception itself is ignored; only the refreshing state is cleared.
    ''' </summary>
    Private Sub OnExceptionWhileRefreshing(ex As Exception)
        IsRefreshing = False
    End Sub


    Private Sub ApplyFilterAndUpdateVisibilityDependantProperties()
        ApplyFilterAndUpdateVisibilityDependantProperties(SlideViewModels)
    End Sub

    ''' <summary>
    ''' The filter is applied only to the given slides, but UpdateVisibilityDependantProperties
    ''' always looks at every slide.
    ''' </summary>
    Private Sub ApplyFilterAndUpdateVisibilityDependantProperties(slideVMs As IEnumerable(Of SlideViewModel))
        slideVMs.ForEach(Sub(slideViewModel) slideViewModel.ApplyFilter(_activeFilter))

        UpdateVisibilityDependantProperties()
    End Sub

    Private Function AllVisibleSlideViewModelsAreSelected() As Boolean
        Dim allVisibleSlideViewModels = SlideViewModels.Where(Function(svm) svm.IsVisible).ToList()

        ' All would be True on an empty list, so Any makes an empty or fully filtered tree read as
        ' not all selected.
        Return allVisibleSlideViewModels.Any _
                AndAlso allVisibleSlideViewModels.All(Function(slideViewModel) slideViewModel.IsSelected)
    End Function

    Private Sub UpdateVisibilityDependantProperties()
        ' Writes the backing field directly, so no selection is pushed down to the links as the
        ' setter would.
        _allVisibleNodesAreSelected = AllVisibleSlideViewModelsAreSelected()

        NotifyPropertiesChanged(NameOf(AllVisibleNodesAreSelected), NameOf(SelectedVisibleLinks), NameOf(TotalNumberOfVisibleLinks))
    End Sub


    Private Sub DispatchOnUIThread(act As Action)
        ' All collection changes triggered by repository events go through here.
        _mainThreadDispatcher.Dispatch(act)
    End Sub

    ''' <summary>
    ''' Lazy, so nothing happens until it is enumerated. Links are grouped by native slide
    ''' reference, and only slides that survive are yielded. For example, with links a and b on A
    ''' and c on a deleted slide B, B's view model is disposed outright, and A is also removed if it
    ''' has no links left.
    ''' </summary>
    Private Iterator Function RemoveLinkInSlideViewModels(links As IList(Of LinkWithAssociatedSlide)) _
            As IEnumerable(Of SlideViewModel)
        For Each slideLinks In links.GroupBy(
                Function(link) link.NativeSlide,
                Function(link) link,
                Function(slide, linksInSlide) New With {.Key = slide, .Links = linksInSlide.ToList()})
            ' Every slide in the input must already have a view model, otherwise First throws.
            Dim destinationSlideViewModel As SlideViewModel = SlideViewModels.First(
                Function(slideViewModel) slideViewModel.NativeSlide Is slideLinks.Key)

            If slideLinks.Key.StillExists = False Then
                DisposeAndRemoveSlideViewModel(destinationSlideViewModel)
                Continue For
            End If

            destinationSlideViewModel.RemoveLinksViewModel(slideLinks.Links)

            If destinationSlideViewModel.LinkViewModels.Any = False Then
                DisposeAndRemoveSlideViewModel(destinationSlideViewModel)
                Continue For
            End If

            Yield destinationSlideViewModel
        Next
    End Function

    Private Iterator Function GroupUpdateBySlides(updates As IList(Of LinkUpdate)) As IEnumerable(Of SlideViewModel)
        ' Groups updates by the new link's native slide, so each slide view model receives all its
        ' updates in one call; like the removal iterator, this only runs when enumerated.
        For Each updatesInSlide In updates.ToDictionaryGroup(Function(update) update.NewLinkWithAssociatedSlide.NativeSlide)
            Dim destinationSlideViewModel As SlideViewModel = SlideViewModels.First(
                Function(slideViewModel) slideViewModel.NativeSlide Is updatesInSlide.Key)

            destinationSlideViewModel.UpdateLinkViewModels(updatesInSlide.Value)

            Yield destinationSlideViewModel
        Next
    End Function

End Class

End Namespace
