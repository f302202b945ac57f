' Search result wrapping the cached library item it matched.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Search
	Public Interface ISearchResult
		ReadOnly Property CachedItem As ICache(Of IStoredItem)
	End Interface
End Namespace
