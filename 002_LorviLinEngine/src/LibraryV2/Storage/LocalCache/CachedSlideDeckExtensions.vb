Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.Storage.LocalCache
    ''' <summary>
    ''' Extensions for a cached <see cref="IStoredSlideDeck"/>.
    ''' </summary>
    Public Module CachedSlideDeckExtensions
        ''' <summary>
        ''' A new cached deck in the same unit, with the same id and name, that holds only the
        ''' slides at the given positions (0-based, in the deck's order), so it is inserted like a
        ''' whole deck.
        ''' </summary>
        <Extension>
        Public Function SelectSlidesAsNewCachedSlideDeck(cachedSlideDeck As ICache(Of IStoredSlideDeck), slideIndexes As Integer()) As ICache(Of IStoredSlideDeck)
            Dim deck As IStoredSlideDeck = cachedSlideDeck.StoredItem
            Dim selectedSlides As List(Of IStoredSlide) = slideIndexes.Select(Function(index) deck.SubItems(index)).ToList()
            Dim selectedDeck As New StoredSlideDeck(selectedSlides, deck.SectionID, deck.Id, deck.Name, deck.LastEditor, deck.LastModificationDate, deck.Tags, deck.NotifyWhenOutdated)
            Return New CachedItem(Of IStoredSlideDeck)(cachedSlideDeck.CachedStorageUnit, selectedDeck)
        End Function
    End Module
End Namespace
