' Acts as the view model for the library pane, tying together a search-results tree, a bottom pane
' of item view models and three secondary views: suggestions, linked-slide sources and dependent
' decks. Synchronizer events and callbacks feed cache changes into ResultsViewModel, which pushes
' its item lists back through UpdateBottomPaneItems; that method rewires the per-item event
' handlers that open the secondary views. Only one secondary view is open at a time, because each
' entry point calls CloseAllViews first. Library-root changes and pane visibility changes lead to
' UpdateLibraryRoots, which posts to a single-worker dataflow block that runs FullSync one request
' at a time.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Constants
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.LibraryRoots.Accessibility
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.DependentItems
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Filters
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.MostSelectedItems
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Notifications
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.Tree
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Folder
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking
Namespace LibraryV2.UI.Pane.ViewModels
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class PaneViewModel
        Inherits LibrarySynchronizationMonitor

        ReadOnly _asyncHelper As IAsyncHelper
        ''' <summary>
        ''' Serializes full syncs: created with one worker and a bounded capacity of two, so at most
        ''' one sync runs and one waits while later posts are declined.
        ''' </summary>
        ReadOnly _fullSyncBlock As Threading.Tasks.Dataflow.ActionBlock(Of Object)
        ReadOnly _linkedSlidesAsDeckExtractor As LinkedSlidesAsDeckExtractor

        Private _searchBarPopupSelectedItem As MostSelectedItemViewModel

        Public Property ContentSourcesViewModel As ContentSourcesViewModel

        Public Property SuggestionsViewModel As SuggestionsViewModel

        Public ReadOnly Property LibraryNotAccessibleViewModel As LibraryNotAccessibleViewModel

        ''' <summary>
        ''' Setting a non-null item records a click statistic, navigates to that item's path and
        ''' sub-item, then closes the popup; setting Nothing only clears the stored value.
        ''' </summary>
        Public Property SearchBarPopupSelectedItem() As MostSelectedItemViewModel
            Set(ByVal value As MostSelectedItemViewModel)
                _searchBarPopupSelectedItem = value
                If _searchBarPopupSelectedItem IsNot Nothing Then
                    StatsTracker.TrackSingleAction(LorviLinActions.LibMostUsedListClick)
                    GoToSelectedItem(_searchBarPopupSelectedItem.DistantPath, _searchBarPopupSelectedItem.SubitemId)
                    HideMostSelectedItems()
                End If
            End Set
            Get
                Return _searchBarPopupSelectedItem
            End Get
        End Property


        ReadOnly _settingsViewModelFactory As SettingsViewModelFactory
        ReadOnly _systemState As ISystemState
        ReadOnly _localCache As ILocalCache
        ReadOnly _attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer

        Public ReadOnly Property SuggestionsLibrary As SuggestionsLibrary
        Public ReadOnly Property MostSelectedItems As MostSelectedItemsViewModel
        Public ReadOnly Property ResultsViewModel As ResultsViewModel
        Public ReadOnly Property PaneBottomViewModel As PaneBottomViewModel
        Public Property Visible As Boolean
        Public ReadOnly Property OpenLibrarySettings As ICommand
        ''' <summary>
        ''' CanExecute reads CanShowMostSelectedItems, so the button can be disabled without
        ''' touching the command; the action either shows or hides the popup depending on current
        ''' pane state.
        ''' </summary>
        Public ReadOnly Property ShowMostSelectedItemsCommand As ICommand = New ActionCommand(Sub() ShowOrHideMostSelectedItems(), Function() CanShowMostSelectedItems, 
                   handleExceptions:=True, featureName:="Library Pane show most selected items")
        Public ReadOnly Property HideMostSelectedItemsCommand As ICommand = New ActionCommand(AddressOf HideMostSelectedItems, 
                   handleExceptions:=True, featureName:="Library Pane hide most selected items")
        Public Property CanShowMostSelectedItems As Boolean = True

        Private _libraryPaneState As LibraryPaneState = LibraryPaneState.AtLeastOneAccessibleLibrary

        ''' <summary>
        ''' Raises PropertyChanged on every set, even when the value is unchanged;
        ''' UpdateLibraryRoots sets it through the main-thread dispatcher.
        ''' </summary>
        Public Property LibraryPaneState As LibraryPaneState
            Get
                Return _libraryPaneState
            End Get
            Set
                _libraryPaneState = value
                NotifyPropertyChanged("LibraryPaneState")
            End Set
        End Property

        Public Property LinkedSlidesAsDeckViewModel As LinkedSlidesAsDeckViewModel
        Public Property SourceSlideAsDeckViewModel As SourceSlideAsDeckViewModel

        ''' <summary>
        ''' Lighter constructor: reuses a supplied bottom pane and builds ResultsViewModel without
        ''' cache, sync system or suggestions library; suggestions get no synchronizer, and only the
        ''' tree-selection handler is subscribed, so no synchronizer or settings events reach this
        ''' instance.
        ''' </summary>
        Public Sub New(settingsViewModelFactory As SettingsViewModelFactory, attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer, paneBottomViewModel As PaneBottomViewModel)
            _attachedPopupWindowDisplayer = attachedPopupWindowDisplayer
            ResultsViewModel = New ResultsViewModel(AddressOf UpdateBottomPaneItems, AddressOf NotifyBottomPaneDisplayResultPaneChanged,
                                                    attachedPopupWindowDisplayer)
            
            _PaneBottomViewModel = paneBottomViewModel
            ' Lets the bottom pane ask the tree to select and highlight the node it needs.
            AddHandler PaneBottomViewModel.UpdateRequestedTreeSelectedItem, AddressOf ResultsViewModel.SelectAndHighlightInRequestedTree
            OpenLibrarySettings = New ActionCommand(Sub()
                                                        Dim settingsViewModel = settingsViewModelFactory.Create()
                                                        Engine.Instance.DisplaySettings(settingsViewModel, SettingsTab.Library)
                                                    End Sub, handleExceptions:=True, featureName:="Library Pane display settings")

            SuggestionsViewModel = New SuggestionsViewModel(AddressOf GetCachedItem, Nothing, attachedPopupWindowDisplayer)
            LinkedSlidesAsDeckViewModel = New LinkedSlidesAsDeckViewModel()
            SourceSlideAsDeckViewModel = New SourceSlideAsDeckViewModel()
            _MostSelectedItems = New MostSelectedItemsViewModel()
        End Sub

        ''' <summary>
        ''' Full constructor: the base class keeps the sync system and library-roots controller, and
        ''' this instance subscribes to the synchronizer, user settings and its child view models so
        ''' cache changes and view requests flow back into the tree and bottom pane.
        ''' </summary>
        Public Sub New(localCache As ILocalCache, syncSystem As ISyncSystem, libraryRootsController As ILibraryRootsController, asyncHelper As IAsyncHelper,
                       systemState As ISystemState, settingsViewModelFactory As SettingsViewModelFactory, effectiveSettings As IEffectiveSettings,
                       linkedSlidesAsDeckExtractor As LinkedSlidesAsDeckExtractor, Optional contentSourcesViewModel As ContentSourcesViewModel = Nothing, Optional attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer = Nothing)
            MyBase.New(syncSystem, libraryRootsController)
            _attachedPopupWindowDisplayer = attachedPopupWindowDisplayer
            _asyncHelper = asyncHelper
            ' The block is created before anything can call UpdateLibraryRoots, which posts to it.
            _fullSyncBlock = CreateActionBlock()
            _linkedSlidesAsDeckExtractor = linkedSlidesAsDeckExtractor
            _localCache = localCache
            Me.ContentSourcesViewModel = contentSourcesViewModel
            _systemState = systemState
            _LibraryNotAccessibleViewModel = New LibraryNotAccessibleViewModel(LibraryRootsController, _systemState, effectiveSettings, settingsViewModelFactory)

            _settingsViewModelFactory = settingsViewModelFactory
            ' Built before ResultsViewModel because the results view model receives it.
            _SuggestionsLibrary = SuggestionsLibrary.Build()
            ' ResultsViewModel exists before PaneBottomViewModel; callbacks it fires meanwhile are
            ' harmless, since UpdateBottomPaneItems and NotifyBottomPaneDisplayResultPaneChanged
            ' return early while the bottom pane is Nothing.
            ResultsViewModel = New ResultsViewModel(GetLibraryRoots, localCache, SyncSystem, SuggestionsLibrary, AddressOf UpdateBottomPaneItems,
                                                    AddressOf NotifyBottomPaneDisplayResultPaneChanged, attachedPopupWindowDisplayer)

            Dim itemViewSizeProvider = New ItemViewSizeProvider(TabType.Library)
            Dim itemsInserterProvider = New ItemsInserterProvider()
            _PaneBottomViewModel = New PaneBottomViewModel(attachedPopupWindowDisplayer, itemViewSizeProvider, itemsInserterProvider)
            AddHandler PaneBottomViewModel.UpdateRequestedTreeSelectedItem, AddressOf ResultsViewModel.SelectAndHighlightInRequestedTree
            OpenLibrarySettings = New ActionCommand(Sub()
                                                        Dim settingsViewModel = _settingsViewModelFactory.Create()
                                                        Engine.Instance.DisplaySettings(settingsViewModel, SettingsTab.Library)
                                                    End Sub, handleExceptions:=True, featureName:="Library Pane display settings")
            _MostSelectedItems = New MostSelectedItemsViewModel()
            SuggestionsViewModel = New SuggestionsViewModel(AddressOf GetCachedItem, syncSystem.LibrarySynchronizer, attachedPopupWindowDisplayer)
            LinkedSlidesAsDeckViewModel = New LinkedSlidesAsDeckViewModel()
            SourceSlideAsDeckViewModel = New SourceSlideAsDeckViewModel()

            ' The synchronizer calls this back with the units it expects to add and remove, so the
            ' tree can change before the cache update finishes.
            SyncSystem.LibrarySynchronizer.UpdateTreeCallback = AddressOf OptimisticallyRenderTreeWithExpectedCacheChanges
            ' Root visibility changes start the root update on a background task rather than on
            ' the raising thread.
            AddHandler UserSettings.Instance.LibraryRootVisibilitiesChanged, Sub() FireLibraryRootsUpdate()
            AddHandler ResultsViewModel.PropertyChanged, AddressOf OnResultsViewModelPropertyChanged
            AddHandler ResultsViewModel.NotificationsViewModel.NotificationSelected, AddressOf GoToSelectedNotification
            ' All three secondary views close through the same path: reset the results, then
            ' navigate to the item that was being viewed.
            AddHandler SuggestionsViewModel.HideView, AddressOf ResetTreeAndResultsAndGoToItem
            AddHandler LinkedSlidesAsDeckViewModel.SourcesHidden, AddressOf ResetTreeAndResultsAndGoToItem
            AddHandler SourceSlideAsDeckViewModel.HideViewEvent, AddressOf ResetTreeAndResultsAndGoToItem
            ' A finished cache update triggers a full tree and bottom-pane refresh, while a single
            ' added unit takes the lighter restart-search path below.
            AddHandler SyncSystem.LibrarySynchronizer.CacheUpdateEnded, AddressOf RefreshTreeAndPaneBottom
            AddHandler SyncSystem.LibrarySynchronizer.StorageUnitAdded, AddressOf ApplySingleCacheChangeToTreeAndPaneBottom
        End Sub

        ''' <summary>
        ''' Passes the expected additions and removals on, together with a requirement that
        ''' ResultsViewModel can check to know whether a secondary view is open.
        ''' </summary>
        Private Sub OptimisticallyRenderTreeWithExpectedCacheChanges(toAdd As List(Of ICachedStorageUnit), toRemove As List(Of ICachedStorageUnit))
            ' No need to refresh the tree if we're currently looking at a dependent or at the sources of a deck, because in order to
            ' apply effects in the source deck this will anyway trigger a cache update... Therefore we will optimistically just change the tree view right then.
            Dim onAnySecondaryView = GetNotOnAnySecondaryViewRequirement()
            ResultsViewModel.OptimisticallyRenderTreeWithExpectedCacheChanges(toAdd, toRemove, onAnySecondaryView)
        End Sub

        ''' <summary>
        ''' Same gating as above, but for one storage unit reported as added: the results view model
        ''' restarts the search and updates the tree with that unit.
        ''' </summary>
        Private Sub ApplySingleCacheChangeToTreeAndPaneBottom(toAdd As ICachedStorageUnit)
            ' No need to refresh the tree if we're currently looking at a dependent or at the sources of a deck, because in order to
            ' apply effects in the source deck this will anyway trigger a cache update... Therefore we will optimistically just change the tree view right then.
            Dim onAnySecondaryView = GetNotOnAnySecondaryViewRequirement()
            ResultsViewModel.RestartSearchAndUpdateTree(toAdd, onAnySecondaryView)
        End Sub

        ''' <summary>
        ''' The condition is true only when neither the dependent-deck view nor the linked-sources
        ''' view is displayed; the requirement's action is an empty Sub.
        ''' </summary>
        Private Function GetNotOnAnySecondaryViewRequirement() As Requirement
            Dim onAnySecondaryView = New Requirement(Function() (Not SourceSlideAsDeckViewModel.DisplayDependent) AndAlso (Not LinkedSlidesAsDeckViewModel.DisplaySources), Sub()
                                                                                                                                                                       End Sub)
            Return onAnySecondaryView
        End Function

        ''' <summary>
        ''' Updates both the tree view and the bottom pane with the sync changes.
        ''' </summary>
        ''' <remarks>
        ''' 1st Case: If you are looking at the sources of a powerpoint slide deck within your tree while you do a template application, then the source deck is likely to
        ''' change, and sources may no longer exist. The only thing that makes sense is to refresh the tree and the bottom pane, so that you can track checkin/checkout changes.
        ''' In this case we take the risk of sending a full search thus resulting in an asynchronous API call.
        ''' Another case would be if you are dragging a locally updated file on a source slide deck in your tree.
        ''' </remarks>
        Private Sub RefreshTreeAndPaneBottom()
            ' The callback runs once the results have been refreshed, so an open secondary view
            ' can be rebuilt against the new results.
            ResultsViewModel.RefreshPaneAfterSync(AddressOf RefreshOpenSecondaryViewAfterSearchResultsWereUpdated)
        End Sub

        ''' <summary>
        ''' Reopens whichever secondary view was showing for the same deck id; ViewDependent and
        ''' TryViewSources each close all views first and then rebuild their filters, so the tree
        ''' and bottom pane reflect the synced cache.
        ''' </summary>
        Private Sub RefreshOpenSecondaryViewAfterSearchResultsWereUpdated()
            If SourceSlideAsDeckViewModel.DisplayDependent Then
                ViewDependent(SourceSlideAsDeckViewModel.SlidesAsDeck.CachedItem.StoredItem.Id)
            ElseIf LinkedSlidesAsDeckViewModel.DisplaySources Then
                TryViewSources(LinkedSlidesAsDeckViewModel.SlidesAsDeck.CachedItem.StoredItem.Id)
            End If
        End Sub

        ''' <summary>
        ''' Results are reset before navigating so the tree is no longer restricted to the secondary
        ''' view's filtered items when the item is located.
        ''' </summary>
        Private Sub ResetTreeAndResultsAndGoToItem(selecteditem As PowerpointSlideDeckItemViewModel)
            ResultsViewModel.ResetResults()
            GoToSelectedItem(selecteditem.CachedItem.CachedStorageUnit.DistantPath, selecteditem.CachedItem.StoredItem.Id)
        End Sub

        ''' <summary>
        ''' Ignored while the bottom pane has not been created yet.
        ''' </summary>
        Private Sub NotifyBottomPaneDisplayResultPaneChanged(displayResultPane As Boolean)
            If PaneBottomViewModel Is Nothing Then
                Return
            End If

            PaneBottomViewModel.DisplayResultPane = displayResultPane
        End Sub

        ''' <summary>
        ''' Skips the update when the bottom pane is missing, or when it already shows a non-empty
        ''' list equal item by item (by ItemViewModelComparer) to the new one; an empty current list
        ''' is always replaced.
        ''' </summary>
        Private Sub UpdateBottomPaneItems(newItems As List(Of ItemViewModel))
            If PaneBottomViewModel Is Nothing OrElse (PaneBottomViewModel.DisplayedItems?.Any() AndAlso
                PaneBottomViewModel.DisplayedItems?.SequenceEqual(newItems, New ItemViewModelComparer)) Then Return
            ' Handlers come off the old items before the collection is swapped and go onto the new
            ' items afterwards, so each displayed item has one subscription per handler and
            ' replaced items stop raising into this pane.
            RemoveShowSuggestionsHandlers()
            RemoveViewSourcesHandlers()
            RemoveViewDependentHandlers()
            PaneBottomViewModel.DisplayedItems = newItems.ToObservableCollection()
            ' While suggestions are open, the original item is selected again in the new list and
            ' its suggestions refreshed, so the suggestions view survives the list change.
            If SuggestionsViewModel.DisplaySuggestions Then
                Dim currentItemId = SuggestionsViewModel.OriginalViewModel.ItemId
                PaneBottomViewModel.SelectItem(currentItemId)
                SuggestionsViewModel.RefreshSuggestions(currentItemId)
            End If
            AddShowSuggestionsHandlers()
            AddViewSourcesHandlers()
            AddViewDependentHandlers()
        End Sub

        ''' <summary>
        ''' Detaches from every displayed item; returns quietly when there is no bottom pane or no
        ''' displayed list.
        ''' </summary>
        Private Sub RemoveShowSuggestionsHandlers()
            If PaneBottomViewModel?.DisplayedItems Is Nothing Then
                Return
            End If

            For Each itemVm In PaneBottomViewModel.DisplayedItems
                RemoveHandler itemVm.ShowSuggestionsEvent, AddressOf TryShowSuggestions
                RemoveHandler itemVm.Selected, AddressOf TryRefreshSuggestionsWithSelectedItem
            Next
        End Sub

        ''' <summary>
        ''' Mirror of the removal above: run on the new list so that showing suggestions and
        ''' selecting an item reach this pane.
        ''' </summary>
        Private Sub AddShowSuggestionsHandlers()
            If PaneBottomViewModel?.DisplayedItems Is Nothing Then
                Return
            End If

            For Each itemVm In PaneBottomViewModel.DisplayedItems
                AddHandler itemVm.ShowSuggestionsEvent, AddressOf TryShowSuggestions
                AddHandler itemVm.Selected, AddressOf TryRefreshSuggestionsWithSelectedItem
            Next
        End Sub

        ''' <summary>
        ''' Acts only while suggestions are open: a selected item with one or more suggestions
        ''' refreshes the view for its id, and an item with zero suggestions closes it. Exceptions
        ''' go to the engine handler instead of the event source.
        ''' </summary>
        Private Sub TryRefreshSuggestionsWithSelectedItem(item As ItemViewModel)
            Try
                ' Marking a suggestion as read or unread resorts the todra, and this event is called. The switch to false would close the todra. But closing suggestions is not what was originally expected when resorting the todra, so this check was added. This means in case of rank 0 we do not close the view
                If SuggestionsViewModel.DisplaySuggestions Then
                    If item.SuggestionsCount >= 1 Then
                        SuggestionsViewModel.RefreshSuggestions(item.CachedItem.StoredItem.Id)
                    Else
                        SuggestionsViewModel.DisplaySuggestions = False
                    End If
                End If
            Catch ex As Exception
                Engine.Instance.HandleException(ex, NameOf(TryShowSuggestions))
            End Try
        End Sub

        ''' <summary>
        ''' Other secondary views are closed before the try block; the item is selected in the
        ''' bottom pane before suggestions are shown and loaded for it.
        ''' </summary>
        Private Sub TryShowSuggestions(originalItemId As String)
            CloseAllViews()
            Try
                PaneBottomViewModel.SelectItem(originalItemId)
                SuggestionsViewModel.DisplaySuggestions = True
                SuggestionsViewModel.RefreshSuggestions(originalItemId)
            Catch ex As Exception
                Engine.Instance.HandleException(ex, NameOf(TryShowSuggestions))
            End Try
        End Sub

        ''' <summary>
        ''' Detaches the sources handler from each displayed item, with the same early return on a
        ''' missing pane or list.
        ''' </summary>
        Private Sub RemoveViewSourcesHandlers()
            If PaneBottomViewModel?.DisplayedItems Is Nothing Then
                Return
            End If

            For Each itemVm In PaneBottomViewModel.DisplayedItems
                RemoveHandler itemVm.ViewSourcesEvent, AddressOf TryViewSources
            Next
        End Sub

        ''' <summary>
        ''' Attaches the sources handler to each newly displayed item.
        ''' </summary>
        Private Sub AddViewSourcesHandlers()
            If PaneBottomViewModel?.DisplayedItems Is Nothing Then
                Return
            End If

            For Each itemVm In PaneBottomViewModel.DisplayedItems
                AddHandler itemVm.ViewSourcesEvent, AddressOf TryViewSources
            Next
        End Sub

        ''' <summary>
        ''' Works on a copy of the deck holding only its linked slides, and subscribes
        ''' RefreshSources to its current sub-item changes so moving between linked slides
        ''' re-filters the tree to that slide's source.
        ''' </summary>
        Private Sub TryViewSources(linkedDeckId As String)
            CloseAllViews()
            Dim linkedSlides = _linkedSlidesAsDeckExtractor.GetCopyOfDeckWithOnlyLinkedSlides(linkedDeckId, _attachedPopupWindowDisplayer)
            LinkedSlidesAsDeckViewModel.DisplaySources = True
            LinkedSlidesAsDeckViewModel.SlidesAsDeck = linkedSlides
            AddHandler linkedSlides.CurrentSubItemChanged, AddressOf RefreshSources
            ' Called once directly so the first linked slide's source is shown without waiting for
            ' a change event.
            RefreshSources()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTViewSourceSlides)
        End Sub

        ''' <summary>
        ''' Turning every flag off is what keeps the secondary views mutually exclusive; each opener
        ''' calls this first.
        ''' </summary>
        Private Sub CloseAllViews()
            SuggestionsViewModel.DisplaySuggestions = False
            SourceSlideAsDeckViewModel.DisplayDependent = False
            LinkedSlidesAsDeckViewModel.DisplaySources = False
        End Sub

        ''' <summary>
        ''' Expects the selected linked slide's source to yield exactly one search result, because
        ''' Single throws otherwise; the tree filter, the bottom-pane list and the final selection
        ''' are all derived from that result.
        ''' </summary>
        Private Sub RefreshSources()
            Dim searchResultsSources = LinkedSlidesAsDeckViewModel.GetSourceForSelectedLinkedSlideAsSearchResult()
            ResultsViewModel.TreeViewModel.ApplyFilter(New SearchFilter(searchResultsSources))
            Dim selectedItem As Storage.LocalCache.ICache(Of IStoredItem) = searchResultsSources.SearchResults.Single().CachedItem
            Dim linkedSlidesSourcesViewModels = ItemViewModelFactory.BuildViewModels(searchResultsSources.SearchResults, SuggestionsLibrary, _attachedPopupWindowDisplayer)
            RestrictItemsInTreeAndBottomPane(linkedSlidesSourcesViewModels)
            GoToSelectedItem(selectedItem)
        End Sub


        ''' <summary>
        ''' Limits the tree's possible results and the bottom pane to the same item list so both
        ''' show the same set.
        ''' </summary>
        Private Sub RestrictItemsInTreeAndBottomPane(itemviewModels As List(Of ItemViewModel))
            ResultsViewModel.RestrictPossibleSearchResultsTo(itemviewModels)
            UpdateBottomPaneItems(itemviewModels)
        End Sub

        ''' <summary>
        ''' Attaches the dependent-deck handler to each displayed item; skipped when there is no
        ''' pane or list.
        ''' </summary>
        Private Sub AddViewDependentHandlers()
            If PaneBottomViewModel?.DisplayedItems Is Nothing Then
                Return
            End If

            For Each itemVm In PaneBottomViewModel.DisplayedItems
                AddHandler itemVm.ViewDependentEvent, AddressOf ViewDependent
            Next
        End Sub

        ''' <summary>
        ''' Detaches the dependent-deck handler before the displayed list is replaced.
        ''' </summary>
        Private Sub RemoveViewDependentHandlers()
            If PaneBottomViewModel?.DisplayedItems Is Nothing Then
                Return
            End If

            For Each itemVm In PaneBottomViewModel.DisplayedItems
                RemoveHandler itemVm.ViewDependentEvent, AddressOf ViewDependent
            Next
        End Sub

        ''' <summary>
        ''' Marks the dependent view as displayed for the source deck, then looks up in the local
        ''' cache every slide deck referencing that deck id.
        ''' </summary>
        Private Sub ViewDependent(sourceDeckId As String)
            CloseAllViews()
            Dim sourceDeck = GetSourceSlideAsDeck(sourceDeckId)
            SourceSlideAsDeckViewModel.DisplayDependent = True
            SourceSlideAsDeckViewModel.SlidesAsDeck = sourceDeck
            Dim linkedSlidesCacheHelper As New LinkedSlidesCacheHelper(LibraryRootsController, _localCache)
            Dim dependentItems = linkedSlidesCacheHelper.GetSlideDecksReferencing({sourceDeckId}).ToList()

            ' With no referencing decks found, the method logs and returns before filtering the
            ' tree or changing the bottom pane.
            If Not dependentItems.Any() Then
                Log.Info($"Could not view dependent slides of deck{sourceDeck.Name}. They are probably being synchronized or have been deleted.",
                         memberName:=NameOf(ViewDependent))
                Return
            End If

            Dim dependentItemsSearchResults = SearchResults.FromCachedItems(dependentItems)
            ResultsViewModel.TreeViewModel.ApplyFilter(New SearchFilter(dependentItemsSearchResults))
            ' Every found item is cast to a slide-deck cache, so the lookup is expected to return
            ' slide decks only.
            Dim dependentsViewModels = dependentItems.Cast(Of ICache(Of IStoredSlideDeck)). _
                  Select(Function(di) New PowerpointSlideDeckItemViewModel(di, _attachedPopupWindowDisplayer)).Cast(Of ItemViewModel)().ToList()
            RestrictItemsInTreeAndBottomPane(dependentsViewModels)
            ' The library root is selected and every dependent's path expanded so all dependents
            ' are visible in the tree; SelectLibraryRoot uses the first dependent, which the empty
            ' check above guarantees exists.
            SelectLibraryRoot(dependentsViewModels)
            ResultsViewModel.ExpandMultiple(dependentsViewModels.Select(Function(i) i.CachedItem.CachedStorageUnit.DistantPath))
            
            StatsTracker.TrackSingleAction(LorviLinActions.PPTClickViewDependentSlides)
        End Sub

        ''' <summary>
        ''' The cached item found by id is cast directly to a slide-deck cache, so an id that points
        ''' at another kind of item throws here.
        ''' </summary>
        Private Function GetSourceSlideAsDeck(sourceDeckId As String) As PowerpointSlideDeckItemViewModel
            Dim cachedItem = GetCachedItem(sourceDeckId)
            Dim slideDeckCache = DirectCast(cachedItem, ICache(Of IStoredSlideDeck))
            Return New PowerpointSlideDeckItemViewModel(slideDeckCache, _attachedPopupWindowDisplayer)
        End Function

        ''' <summary>
        ''' Lookups go through ResultsViewModel, which is also what SuggestionsViewModel receives as
        ''' its item source.
        ''' </summary>
        Private Function GetCachedItem(itemId As String) As ICache(Of IStoredItem)
            Return ResultsViewModel.GetCachedItem(itemId)
        End Function

        ''' <summary>
        ''' Runs the update on the thread pool and does not wait for it, so event raisers are not
        ''' blocked by computing pane state.
        ''' </summary>
        Private Sub FireLibraryRootsUpdate()
            Task.Run(AddressOf UpdateLibraryRoots).FireAndForget()
        End Sub

        ''' <summary>
        ''' Does nothing while the pane is hidden; OnHostVisibilityChanged calls this again when the
        ''' pane becomes visible.
        ''' </summary>
        Public Sub UpdateLibraryRoots()
            If Not Visible Then
                Return
            End If
            ' Pane state is computed on the calling thread, but the bound property is set through
            ' the main-thread dispatcher.
            Dim paneState = New LibraryPaneStateProvider(AddressOf GetLibraryRoots).GetState()
            SuggestionsLibrary.RefreshCanSuggest()
            _asyncHelper.DispatchToMainThread(Sub() LibraryPaneState = paneState)
            Log.Info("About to start full sync")
            ' The posted value is ignored; each post only requests one FullSync. If one sync is
            ' running and one is queued, the post is declined, which loses nothing because the
            ' queued sync reads the library roots only when it starts.
            _fullSyncBlock.Post(Nothing)
        End Sub

        Public Sub FocusOnLibraryTab()
            ContentSourcesViewModel?.FocusOnTab("Slides & Shapes")
        End Sub

        ''' <summary>
        ''' Runs inside the action block. Order: the tree gets the current roots (its display
        ''' refreshed only when no search is active), then watchers are updated, then a full sync is
        ''' buffered. Exceptions are logged rather than rethrown so a failure does not fault the
        ''' action block and later posts still run.
        ''' </summary>
        Private Sub FullSync()
            Try
                Log.Info("Full sync started")
                Dim libraryRoots = GetLibraryRoots()
                ResultsViewModel.TreeViewModel.SetLibraryRoots(libraryRoots, Not ResultsViewModel.IsSearchActive())
                SyncSystem.UpdateWatchers(libraryRoots)
                SyncSystem.BufferFullSync(libraryRoots)
                Log.Info("Full sync started successfully")
            Catch ex As Exception
                Log.Fatal("Sync failure: ", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Example: three update requests arriving together give one running sync, one queued and
        ''' the third declined; MaxDegreeOfParallelism of one keeps two syncs from running at once.
        ''' </summary>
        Private Function CreateActionBlock() As Threading.Tasks.Dataflow.ActionBlock(Of Object)
            Dim options As New Threading.Tasks.Dataflow.ExecutionDataflowBlockOptions()
            options.BoundedCapacity = 2
            options.MaxDegreeOfParallelism = 1
            Return New Threading.Tasks.Dataflow.ActionBlock(Of Object)(Sub(obj) FullSync(), options)
        End Function

        ''' <summary>
        ''' The popup is shown only when the pane is visible, no synchronization or upload is in
        ''' progress, the search text is empty and the list is non-empty after a refresh; any failed
        ''' check hides it.
        ''' </summary>
        Private Sub ShowOrHideMostSelectedItems()
            If Not Visible Then
                _MostSelectedItems.IsSearchBarPopupVisible = False
                Return
            End If
            If IsSynchronizingOrUploading Then
                _MostSelectedItems.IsSearchBarPopupVisible = False
                Return
            End If
            If Not String.IsNullOrEmpty(ResultsViewModel.SearchText) Then
                _MostSelectedItems.IsSearchBarPopupVisible = False
                Return
            End If
            ' The cheaper checks come first so the list is refreshed only when the popup could
            ' actually be shown.
            _MostSelectedItems.Refresh()
            If Not _MostSelectedItems.Items.Any() Then
                _MostSelectedItems.IsSearchBarPopupVisible = False
                Return
            End If
            _MostSelectedItems.IsSearchBarPopupVisible = True
        End Sub

        Private Sub HideMostSelectedItems()
            _MostSelectedItems.IsSearchBarPopupVisible = False
        End Sub

        ''' <summary>
        ''' Unpacks a cached item into its storage unit's distant path and the stored item's id.
        ''' </summary>
        Private Sub GoToSelectedItem(cachedItemToSelect As ICache(Of IStoredItem))
            Dim selectedDistantPath As StructuredPath = cachedItemToSelect.CachedStorageUnit.DistantPath
            Dim subitemId As String = cachedItemToSelect.StoredItem.Id
            GoToSelectedItem(selectedDistantPath, subitemId)
        End Sub

        ''' <summary>
        ''' When the tree node is already selected, its item is selected in the bottom pane at once;
        ''' otherwise the id is handed to the bottom pane as ItemToBeSelectedId and the tree node is
        ''' highlighted and focused instead.
        ''' </summary>
        Private Sub GoToSelectedItem(distantPath As StructuredPath, subItemId As String)
            Dim isThisNodeAlreadySelected As Boolean = ResultsViewModel.IsNodeAlreadySelected(distantPath)
            If isThisNodeAlreadySelected Then
                PaneBottomViewModel.SelectItem(subItemId)
            Else
                PaneBottomViewModel.ItemToBeSelectedId = subItemId
                ResultsViewModel.HighlightAndFocusTreeNode(distantPath)
            End If
        End Sub

        ''' <summary>
        ''' Uses the first item's library root only and selects the matching root folder in the
        ''' tree; First throws if the list is empty or no root folder has that path.
        ''' </summary>
        Private Sub SelectLibraryRoot(itemViewModels As List(Of ItemViewModel))
            Dim libraryRootPath = itemViewModels.First().LibraryRoot.Path
            Dim libraryRootVM As FolderViewModel = ResultsViewModel.TreeViewModel.LibraryRootViewModels.First(Function(l) l.DistantPath.Equals(libraryRootPath))
            libraryRootVM.IsSelected = True
        End Sub

        ''' <summary>
        ''' Root changes go through the same update as visibility changes; exceptions are logged so
        ''' they do not escape to the base class.
        ''' </summary>
        Protected Overrides Sub OnLibraryRootsChanged()
            Try
                Log.Debug("Entered ")
                UpdateLibraryRoots()
            Catch ex As Exception
                Log.Fatal("unexpected exception", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Hiding stops file watchers, clears search, resets filters and closes secondary views, so
        ''' the pane reopens in its default state. Showing clears the accessibility cache first and
        ''' then queues the background root update.
        ''' </summary>
        Public Sub OnHostVisibilityChanged(hostVisible As Boolean)
            Try
                Visible = hostVisible
                If Not Visible Then
                    SyncSystem.StopWatchers()
                    ResultsViewModel.ClearSearch.Execute(Nothing)
                    ResultsViewModel.FiltersMenuViewModel.ResetFilters()
                    CloseAllViews()
                Else
                    LibraryAccessibility.InvalidateCache()
                    FireLibraryRootsUpdate()
                End If
            Catch ex As Exception
                Log.Fatal("unexpected exception", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Any SearchText change re-evaluates the popup, so typing hides it and clearing the text
        ''' can bring it back.
        ''' </summary>
        Private Sub OnResultsViewModelPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            If e.PropertyName = "SearchText" Then
                ShowOrHideMostSelectedItems()
            End If
        End Sub

        ''' <summary>
        ''' Ignores notifications with no cached storage unit or whose library root is hidden. For a
        ''' pending suggestion, suggestions are opened for the item before navigating to it.
        ''' </summary>
        Private Sub GoToSelectedNotification(notificationVM As NotificationViewModel)
            Dim cachedStorageUnit = notificationVM.GetCachedStorageUnit()
            If cachedStorageUnit Is Nothing OrElse Not UserSettings.Instance.GetLibraryRootVisibility(cachedStorageUnit.LibraryRoot) Then Return
            Dim notification = notificationVM.Notification
            Dim subItemId = notification.Id
            If notification.IsRelatedToAPendingSuggestion Then
                TryShowSuggestions(subItemId)
            End If
            GoToSelectedItem(cachedStorageUnit.DistantPath, subItemId)
        End Sub

        ''' <summary>
        ''' Added this method so thatt PaneBottomViewModel and SubViews can be realigned when getting back from OOBE
        ''' </summary>
        Public Sub Reinitialize()
            ' Delegates entirely to ResultsViewModel.
            ResultsViewModel.Reinitialize()
        End Sub
    End Class
End Namespace
