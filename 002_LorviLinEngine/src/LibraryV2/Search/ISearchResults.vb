' Search outcome: matched cached items plus dummy storage units, membership tests for tree nodes
' or caches, and WithDependentItems, which derives another result set from a local cache.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel

Namespace LibraryV2.Search
    Public Interface ISearchResults
        ReadOnly Property SearchResults As List(Of ISearchResult)
        ReadOnly Property DummyStorageUnitResults As List(Of ICachedStorageUnit)
        Function IsSearchResult(node As ITreeNode) As Boolean
        Function IsSearchResult(cache As ICache(Of IStoredItem)) As Boolean
        Function WithDependentItems(localCache As ILocalCache) As ISearchResults
    End Interface
End Namespace
