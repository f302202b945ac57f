Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    ''' <summary>
    ''' Finds, in the local cache, the stored slide a presentation slide was inserted from.
    ''' </summary>
    Friend Class SourceSlideHelper
        Private ReadOnly _localCache As ILocalCache

        Public Sub New(localCache As ILocalCache)
            _localCache = localCache
        End Sub

        ''' <summary>
        ''' Nothing when the slide carries no library information, or when its stored item is no
        ''' longer cached. The part index of the label picks the slide within the stored deck.
        ''' </summary>
        Public Function GetSourceSlideOrNothing(slide As MsPowerPoint.Slide) As IStoredSlide
            Dim information = LibrarySlideInfo.GetInformation(slide)
            If information Is Nothing OrElse String.IsNullOrEmpty(information.StoredItemId) Then Return Nothing

            Dim cachedDeck As ICache(Of IStoredSlideDeck) = Nothing
            If Not _localCache.GetElementsById(Of IStoredSlideDeck)().TryGetValue(information.StoredItemId, cachedDeck) Then Return Nothing

            Dim subItems = cachedDeck.StoredItem.SubItems
            Dim index = Math.Max(information.IndexInSlideDeck, 1) - 1
            Return If(index < subItems.Length, subItems(index), Nothing)
        End Function
    End Class
End Namespace
