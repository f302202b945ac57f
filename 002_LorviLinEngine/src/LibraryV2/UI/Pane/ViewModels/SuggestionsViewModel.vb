Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Notifications
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' The replacement suggestions made for one slide deck. Approving one replaces the deck's
    ''' slides with the suggested ones, tells the suggester, and removes the suggestion.
    ''' </summary>
    Public Class SuggestionsViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _getCachedItem As Func(Of String, ICache(Of IStoredItem))
        Private ReadOnly _attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer
        Private _displaySuggestions As Boolean
        Private _originalViewModel As PowerpointSlideDeckItemViewModel

        ''' <summary>
        ''' Raised when the view closes, with the deck whose suggestions it showed.
        ''' </summary>
        Public Event HideView(originalItem As PowerpointSlideDeckItemViewModel)

        ''' <summary>
        ''' Without a synchronizer the suggestions are refreshed only on request.
        ''' </summary>
        Public Sub New(getCachedItem As Func(Of String, ICache(Of IStoredItem)), librarySynchronizer As ILibrarySynchronizer,
                       attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
            _getCachedItem = getCachedItem
            _attachedPopupWindowDisplayer = attachedPopupWindowDisplayer
            If librarySynchronizer IsNot Nothing Then
                AddHandler librarySynchronizer.CacheUpdateEnded,
                    Sub(toAdd, toDelete) If DisplaySuggestions AndAlso OriginalViewModel IsNot Nothing Then RefreshSuggestions(OriginalViewModel.ItemId)
            End If
        End Sub

        Public Property DisplaySuggestions As Boolean
            Get
                Return _displaySuggestions
            End Get
            Set(value As Boolean)
                _displaySuggestions = value
                NotifyPropertyChanged(NameOf(DisplaySuggestions))
            End Set
        End Property

        Public ReadOnly Property OriginalViewModel As PowerpointSlideDeckItemViewModel
            Get
                Return _originalViewModel
            End Get
        End Property

        Public ReadOnly Property Suggestions As New ObservableCollection(Of SuggestionItemViewModel)

        Public ReadOnly Property HideViewCommand As ICommand = New ActionCommand(Sub() Hide(), True, "Library Hide Suggestions")

        Private Sub Hide()
            DisplaySuggestions = False
            RaiseEvent HideView(OriginalViewModel)
        End Sub

        ''' <summary>
        ''' Shows the suggestions made for the deck of this id; an id that is no cached deck shows
        ''' none.
        ''' </summary>
        Public Sub RefreshSuggestions(originalItemId As String)
            Suggestions.Clear()
            Dim cachedDeck = TryCast(_getCachedItem(originalItemId), ICache(Of IStoredSlideDeck))
            _originalViewModel = If(cachedDeck Is Nothing, Nothing, New PowerpointSlideDeckItemViewModel(cachedDeck, _attachedPopupWindowDisplayer))
            NotifyPropertyChanged(NameOf(OriginalViewModel))
            If cachedDeck Is Nothing Then Return
            For Each suggestion In SuggestionsCacheHelper.Build().GetSuggestions(originalItemId)
                Suggestions.Add(New SuggestionItemViewModel(suggestion, AddressOf ApproveAsync, _attachedPopupWindowDisplayer))
            Next
        End Sub

        Private Async Function ApproveAsync(suggestion As SuggestionItemViewModel) As Task
            Dim original = OriginalViewModel.CachedItem
            Dim originalDeck = DirectCast(original, ICache(Of IStoredSlideDeck))
            Dim suggestionUnit = suggestion.CachedItem.CachedStorageUnit
            Using suggestedPresentation = TemporaryPresentation.FromCopyOf(suggestionUnit.GetContentFile)
                Dim editor As New SlideDeckPresentationEditorFromSuggestion(original.CachedStorageUnit.Name, original.CachedStorageUnit.ParentFolderPath,
                                                                            suggestedPresentation.Presentation, New SubsectionMarkersHandler())
                Await editor.ReplaceAsync(originalDeck)
            End Using

            Dim accepted As New AcceptedSuggestionNotification(Date.UtcNow, original.StoredItem.Id, Environment.UserName, suggestion.CachedItem.StoredItem.LastEditor)
            Await New NotificationSender(NinjectKernel.Get(Of ILocalCache), New CachedNotificationsReader()).SendNotificationAsync(accepted, suggestionUnit.LibraryRoot)
            Await suggestionUnit.LibraryRoot.DeleteStorageUnitsAsync({suggestionUnit.DistantPath})
            StatsTracker.TrackSingleAction(LorviLinActions.PPTReplacementSuggestionApproved)
            Hide()
        End Function
    End Class
End Namespace
