Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' Shows a linked deck as the deck of its linked slides alone, so that each can be traced to
    ''' its source. The copy lives in memory only; the cached deck is not changed.
    ''' </summary>
    Public Class LinkedSlidesAsDeckExtractor
        Private ReadOnly _localCache As ILocalCache

        Public Sub New(localCache As ILocalCache)
            _localCache = localCache
        End Sub

        Public Function GetCopyOfDeckWithOnlyLinkedSlides(linkedDeckId As String, attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer) As PowerpointSlideDeckItemViewModel
            Dim cachedDeck = _localCache.GetElementsById(Of IStoredSlideDeck)()(linkedDeckId)
            Dim deck = cachedDeck.StoredItem
            Dim linkedSlides As List(Of IStoredSlide) = deck.SubItems.Where(Function(slide) slide.LinkedSlideInformation IsNot Nothing).ToList
            Dim copy As New StoredSlideDeck(linkedSlides, deck.SectionID, deck.Id, deck.Name, deck.LastEditor, deck.LastModificationDate, deck.Tags, deck.NotifyWhenOutdated)
            Return New PowerpointSlideDeckItemViewModel(New CachedItem(Of IStoredSlideDeck)(cachedDeck.CachedStorageUnit, copy), attachedPopupWindowDisplayer)
        End Function
    End Class
End Namespace
