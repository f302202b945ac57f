' Wraps one cached stored item as a search result, exposing it read-only through the search result
' interface so it can be stored in result lists.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Search

Friend Class SearchResult
    Implements ISearchResult

    Public ReadOnly Property CachedItem As ICache(Of Storage.StoredContent.IStoredItem) Implements ISearchResult.CachedItem

    Public Sub New(cachedItem As ICache(Of Storage.StoredContent.IStoredItem))
        Me.CachedItem = cachedItem
    End Sub

End Class

End Namespace
