' Search result that points at one sub-item of a deck, keeping the cached item in the base result
' and the sub-item's position in ItemIndex.
Namespace LibraryV2.Search

    Friend Class DeckItemSearchResult
        Inherits SearchResult

        Property ItemIndex As Integer

        Public Sub New(ByVal cachedItem As Storage.LocalCache.ICache(Of Storage.StoredContent.IStoredItem), ByVal itemIndex As Integer)
            MyBase.New(cachedItem)
            Me.ItemIndex = itemIndex
        End Sub

    End Class

End Namespace
