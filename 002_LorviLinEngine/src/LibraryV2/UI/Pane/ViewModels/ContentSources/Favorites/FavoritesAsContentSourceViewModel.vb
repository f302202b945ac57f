' Shows the user's favorite items as a tab of the library pane and keeps the bottom pane's
' displayed item list in step with the favorites store. Entering the tab starts an update that
' compares displayed ids with favorite ids, builds view models for new favorites from the local
' cache and removes items that are no longer favorites. Each item view model created here is
' subscribed to its favorite-changed event, so toggling a favorite later inserts or removes that
' item directly. Insertions keep the list ordered by lower-cased name, and list changes are run
' through the main thread dispatcher.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.LibraryFavorites
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.StorageInRemoteRepositories
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.LibraryV2.UI.Pane.Models
Imports LorviLin.Engine.LibraryV2.UI.Pane.Tools
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Favorites
Partial Public Class FavoritesAsContentSourceViewModel
    Inherits ContentSourceViewModelBase

    Private ReadOnly _favorites As IFavorites
    Private ReadOnly _localCache As ILocalCache
    Private ReadOnly _attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer
    Private ReadOnly _paneViewModel As PaneViewModel
    Public Property GoToLibraryCommand As ICommand
    ''' <summary>
    ''' Guards both update routines: it is set before the work starts and cleared in a Finally
    ''' block, so a call made while an update is running returns without doing anything.
    ''' </summary>
    Private Property UpdateOngoing As Boolean

    Public Const FavoritesName As String = "Favorites"

    ''' <summary>
    ''' The favorites tab starts unselected; its items open their popups through the pane host.
    ''' </summary>
    Public Sub New(paneHost As LorviLin.Engine.Tools.UI.IPaneHost, localCache As ILocalCache, favorites As IFavorites)
        MyBase.New(FavoritesName, ContentSourceType.Favorites, False, paneHost)
        _localCache = localCache
        _favorites = favorites
        _attachedPopupWindowDisplayer = New AttachedPopupWindowDisplayer(paneHost)
        ' The command ignores its parameter and switches the pane host to the "Slides & Shapes"
        ' tab.
        GoToLibraryCommand = New ActionCommand(Sub(o) GoToLibrary(), True, "Library Pane favorites go to library")
    End Sub

    Protected Overrides Sub OnLeavingTab()
    End Sub

    Protected Overrides Sub OnEnteringTab()
        ' The update is not awaited, so entering the tab returns before the favorites are loaded.
        UpdatePaneBottomContentAsync().FireAndForget(Nothing)
        StatsTracker.TrackSingleAction(LorviLinActions.PPT_LibClickonFavPane)
    End Sub

    Public ReadOnly Property RepositoryHasFavorites As Boolean
        Get
            ' This value is computed, not stored, so the update routines raise a change
            ' notification for it after they alter the list.
            Return _favorites IsNot Nothing AndAlso _favorites.GetAllFavoriteIds.Any()
        End Get
    End Property

    Public ReadOnly Property PaneBottomViewModel As PaneBottomViewModel
        Get
            Return _paneViewModel.PaneBottomViewModel
        End Get
    End Property

    Private Shared Sub GoToLibrary()
        LibraryV2PaneHostForm.FocusOnContentSourceTab("Slides & Shapes")
    End Sub

    Private Async Function UpdatePaneBottomContentAsync() As Task
        ' Favorites can only be built from cached items, so an empty local cache ends the update
        ' here.
        If UpdateOngoing OrElse Not _localCache.Content.Any Then Return

        UpdateOngoing = True

        Try
            If Me.PaneBottomViewModel.DisplayedItems Is Nothing Then Me.PaneBottomViewModel.DisplayedItems = New ObservableCollection(Of ItemViewModel)

            Dim displayedItemsIds As List(Of String) = Me.PaneBottomViewModel.DisplayedItems.Select(Function(item) item.CachedItem.StoredItem.Id).ToList
            Dim favoritesIds As List(Of String) = _favorites.GetAllFavoriteIds.ToList

            ' Nothing changes when both id sets match. For example, displayed {A,B} and favorites
            ' {B,A} give an intersection count of 2, equal to both counts, so the method returns.
            If displayedItemsIds.Intersect(favoritesIds).Count = favoritesIds.Count AndAlso favoritesIds.Count = displayedItemsIds.Count Then Return

            ' Additions are awaited before removals run. Both steps work from the id lists taken
            ' before this await.
            Await DisplayNewFavoritesAsync(displayedItemsIds, favoritesIds)
            HideFormerFavoritesAsync(displayedItemsIds, favoritesIds)

            NotifyPropertyChanged(NameOf(RepositoryHasFavorites))
        Finally
            UpdateOngoing = False
        End Try
    End Function

    Private Async Function DisplayNewFavoritesAsync(displayedItemsIds As List(Of String), favoritesIds As List(Of String)) As Task
        Dim newFavoritesIds As List(Of String) = favoritesIds.Except(displayedItemsIds).ToList
        If Not newFavoritesIds.Any Then Return

        For Each newFavoriteId As String In newFavoritesIds
            ' The cache dictionary is fetched again for each id. An id missing from the cache
            ' yields Nothing and is skipped.
            Dim item As ItemViewModel = Await CreateItemViewModelAsync(_localCache.GetElementsById(Of IStoredItem)(), newFavoriteId)
            If item IsNot Nothing Then
                InsertInDisplayedItems(item)
                Await Task.Delay(10)
            End If
        Next
    End Function

    Private Async Function CreateItemViewModelAsync(cachedItems As Dictionary(Of String, ICache(Of IStoredItem)), id As String) As Task(Of ItemViewModel)
        ' The view model is built on a thread pool thread, and insertion moves back to the main
        ' thread through the dispatcher.
        Return Await Task.Run(Function() If(cachedItems.ContainsKey(id), CreateItemViewModel(cachedItems(id)), Nothing))
    End Function

    Private Sub HideFormerFavoritesAsync(displayedItemsIds As List(Of String), favoritesIds As List(Of String))
        Dim formerFavoritesIds = displayedItemsIds.Except(favoritesIds).ToList
        If formerFavoritesIds.Any() Then
            For Each formerFavoriteId As String In formerFavoritesIds
                ' If no displayed item has the id, Nothing is passed on for removal.
                RemoveFromDisplayedItems(PaneBottomViewModel.DisplayedItems.FirstOrDefault(Function(item) item.CachedItem.StoredItem.Id = formerFavoriteId))
            Next
        End If
    End Sub

    Private Sub RefreshPaneBottomContent()
        If UpdateOngoing OrElse Not _localCache.Content.Any Then Return

        UpdateOngoing = True

        Try
            ' Replaces the whole collection rather than merging, with items ordered through
            ' OrderBy on Name.
            Me.PaneBottomViewModel.DisplayedItems = GetFavoritesByAscendingOrder.ToObservableCollection

            NotifyPropertyChanged(NameOf(RepositoryHasFavorites))
        Finally
            UpdateOngoing = False
        End Try
    End Sub

    Private Sub OnItemIsFavoriteChanged(item As ItemViewModel)
        ' Every item made by CreateItemViewModel calls this handler when its favorite state flips.
        If item.IsFavorite Then
            InsertInDisplayedItems(item)
        Else
            RemoveFromDisplayedItems(item)
        End If

        NotifyPropertyChanged(NameOf(RepositoryHasFavorites))
    End Sub

    Private Sub InsertInDisplayedItems(item As ItemViewModel)
        If item Is Nothing Then Return
        Dim displayedItems As ObservableCollection(Of ItemViewModel) = Me.PaneBottomViewModel.DisplayedItems
        If displayedItems Is Nothing Then Return

        ' An empty list takes the item at index 0.
        Dim indexToInsert As Integer = 0
        If displayedItems.Any Then
            indexToInsert = GetInsertIndexInDisplayedItemsSortedByAscendingName(item, displayedItems)
        End If

        ' The index is computed on the calling thread and then applied on the main thread.
        Engine.Instance.MainThreadDispatcher.Invoke(Sub() Me.PaneBottomViewModel.AddToDisplayedItems(indexToInsert, item))
    End Sub

    Private Shared Function GetInsertIndexInDisplayedItemsSortedByAscendingName(item As ItemViewModel, displayedItems As ObservableCollection(Of ItemViewModel)) As Integer
        ' Finds the first item whose lower-cased name sorts after the new one. With "apple" and
        ' "Cherry", inserting "banana" gives index 1. Inserting "zebra" finds no match, so -1
        ' becomes Count, which is 2, and the item is appended.
        Dim insertIndex As Integer = displayedItems.ToList.FindIndex(Function(displayedItem) displayedItem.Name.ToLower > item.Name.ToLower)
        If insertIndex = -1 Then insertIndex = displayedItems.Count
        Return insertIndex
    End Function

    Private Sub RemoveFromDisplayedItems(item As ItemViewModel)
        Engine.Instance.MainThreadDispatcher.Invoke(Sub() Me.PaneBottomViewModel.RemoveFromDisplayedItems(item))
    End Sub

    Private Function GetFavoritesByAscendingOrder() As IEnumerable(Of ItemViewModel)
        Dim favoritesIds As IEnumerable(Of String) = _favorites.GetAllFavoriteIds
        Dim cachedItems As Dictionary(Of String, ICache(Of IStoredItem)) = _localCache.GetElementsById(Of IStoredItem)()
        ' Favorite ids absent from the local cache are dropped. Each remaining entry goes through
        ' CreateItemViewModel, so its favorite-changed handler is attached.
        Dim differences = favoritesIds.Where(Function(id) cachedItems.ContainsKey(id)).Select(Function(id) cachedItems(id)).Select(AddressOf CreateItemViewModel)
        Dim favoritesAsViewModel As List(Of ItemViewModel) = differences.ToList

        NotifyPropertyChanged(NameOf(RepositoryHasFavorites))

        Return favoritesAsViewModel.OrderBy(Function(i) i.Name)
    End Function

    Private Function CreateItemViewModel(cachedItem As ICache(Of IStoredItem)) As ItemViewModel
        ' Every item shares this tab's popup displayer. The subscription below is what lets later
        ' favorite toggles reach OnItemIsFavoriteChanged.
        Dim item As ItemViewModel = ItemViewModelFactory.CreateItemViewModel(cachedItem, Nothing, _attachedPopupWindowDisplayer, LorviLinActions.BrowserContextualMenuActionAddToFavorites)
        AddHandler item.IsFavoriteChanged, AddressOf OnItemIsFavoriteChanged
        Return item
    End Function

End Class
End Namespace
