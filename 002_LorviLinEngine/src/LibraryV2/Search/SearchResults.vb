' Collects the cached items that match a search, plus whole storage units whose path matched, and
' answers whether a tree node or cached item belongs to the results. Results come from three
' sources: every item of the given storage units, a plain list of cached items, or Lucene
' documents whose "Id" field matches an item's IndexId or a unit's path. Items matched by Lucene
' documents carrying an "ItemIndex" field become deck item results that track the lowest matched
' index. WithDependentItems later appends slide decks that reference decks already in the results.
Imports Lucene.Net.Documents
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel

Namespace LibraryV2.Search

Friend Class SearchResults
    Implements ISearchResults

    Public ReadOnly Property SearchResults As List(Of ISearchResult) Implements ISearchResults.SearchResults

    Private ReadOnly Property DummyStorageUnitResults As List(Of ICachedStorageUnit) Implements ISearchResults.DummyStorageUnitResults

    ''' <summary>
    ''' Rebuilt on every read, so it reflects items appended after construction; paths shared by an
    ''' item and a dummy unit appear once.
    ''' </summary>
    Private ReadOnly Property ResultPaths As IEnumerable(Of String)
        Get
            Return SearchResults.Select(Function(searchResult) searchResult.CachedItem.CachedStorageUnit.DistantPath.PathAsString).Union(DummyStorageUnitResults.Select(Function(cachedStorageUnit) cachedStorageUnit.DistantPath.PathAsString)).Distinct.ToList
        End Get
    End Property

    ''' <summary>
    ''' Filled once at the end of each constructor, so the cache overload of IsSearchResult only
    ''' sees results present at that time.
    ''' </summary>
    Private ReadOnly _searchResultIndexIds As HashSet(Of String)

    Public Shared Function GetAllPossibleResults(cachedStorageUnits As IEnumerable(Of ICachedStorageUnit)) As ISearchResults
        Return New SearchResults(cachedStorageUnits)
    End Function

    Public Shared Function FromCachedItems(items As IEnumerable(Of ICache(Of Storage.StoredContent.IStoredItem))) As ISearchResults
        Return New SearchResults(items)
    End Function

    Private Sub New(items As IEnumerable(Of ICache(Of Storage.StoredContent.IStoredItem)))
        _SearchResults = items.Select(Function(item) New SearchResult(item)).Cast(Of ISearchResult).ToList
        _searchResultIndexIds = New HashSet(Of String)(SearchResults.Select(Function(result) result.CachedItem.IndexId).ToList)
        _DummyStorageUnitResults = New List(Of ICachedStorageUnit)
    End Sub

    Private Sub New(cachedStorageUnits As IEnumerable(Of ICachedStorageUnit))
        Dim items As IEnumerable(Of ISearchResult) = cachedStorageUnits.SelectMany(Function(cachedStorageUnit) cachedStorageUnit.CachedItems).Select(Function(cachedItem) New SearchResult(cachedItem)).Cast(Of ISearchResult)

        ' Sorting by name is done only for this "all results" case; the other constructors keep
        ' input or document order.
        _SearchResults = items.OrderBy(Function(res) res.CachedItem.StoredItem.NameEvenIfEmpty).ToList
        _searchResultIndexIds = New HashSet(Of String)(SearchResults.Select(Function(result) result.CachedItem.IndexId).ToList)
        _DummyStorageUnitResults = New List(Of ICachedStorageUnit)
    End Sub

    Public Sub New(cachedStorageUnits As ICollection(Of ICachedStorageUnit), documents As IList(Of Document))
        _SearchResults = New List(Of ISearchResult)
        ' A document whose "Id" equals a storage unit's path marks the whole unit as a hit,
        ' separately from item hits.
        _DummyStorageUnitResults = GetDummyStorageUnitResults(cachedStorageUnits, documents)

        ' ToDictionary throws if two cached items share an IndexId.
        Dim itemIndexIdMap As Dictionary(Of String, ICache(Of Storage.StoredContent.IStoredItem)) = cachedStorageUnits.SelectMany(Function(csu) csu.CachedItems).ToDictionary(Function(i) i.IndexId)

        ' Documents whose Id matches no cached item are skipped here; they may still have matched
        ' a unit above.
        For Each document In documents.Where(Function(doc) itemIndexIdMap.ContainsKey(doc.Get("Id")))
            AddCachedItem(itemIndexIdMap, document)
        Next
        _searchResultIndexIds = New HashSet(Of String)(SearchResults.Select(Function(result) result.CachedItem.IndexId).ToList)
    End Sub

    Private Shared Function GetDummyStorageUnitResults(cachedStorageUnits As ICollection(Of ICachedStorageUnit), documents As IEnumerable(Of Document)) As List(Of ICachedStorageUnit)
        Return cachedStorageUnits.Where(Function(cachedStorageUnit) documents.Select(Function(doc) doc.Get("Id")).Contains(cachedStorageUnit.DistantPath.PathAsString)).ToList
    End Function

    Public Function IsSearchResult(node As ITreeNode) As Boolean Implements ISearchResults.IsSearchResult
        ' Also matches a node whose path plus the dummy unit name equals a result path, so the
        ' parent of a matched dummy unit counts as a hit.
        Return ResultPaths.Any(Function(path) node.DistantPath.PathAsString = path OrElse node.DistantPath.Combine(Storage.DistantUnits.DummyDistantStorageUnit.DummyName).Equals(path.ToStructuredPath))
    End Function

    Public Function IsSearchResult(cache As ICache(Of Storage.StoredContent.IStoredItem)) As Boolean Implements ISearchResults.IsSearchResult
        Return _searchResultIndexIds.Contains(cache.IndexId)
    End Function

    Private Sub AddCachedItem(cachedItemsMap As Dictionary(Of String, ICache(Of Storage.StoredContent.IStoredItem)), document As Document)
        Dim itemIndex = document.Get("ItemIndex")
        Dim cachedItem = cachedItemsMap(document.Get("Id"))
        Dim alreadyAddedCachedItem = SearchResults.SingleOrDefault(Function(resultCachedItem) resultCachedItem.CachedItem.IndexId Is cachedItem.IndexId)

        ' No ItemIndex means the whole item matched: this replaces any earlier result for the
        ' item, including a deck item result.
        If itemIndex Is Nothing Then
            If alreadyAddedCachedItem IsNot Nothing Then
                SearchResults.Remove(alreadyAddedCachedItem)
            End If
            SearchResults.Add(New SearchResult(cachedItem))
        Else
            AddOrUpdateDeckItemSearchResult(cachedItem, CType(itemIndex, Integer), alreadyAddedCachedItem)
        End If
    End Sub

    ''' <summary>
    ''' Changes this instance in place and returns it for chaining.
    ''' </summary>
    Public Function WithDependentItems(localCache As ILocalCache) As ISearchResults Implements ISearchResults.WithDependentItems
        Dim slideDeckIds As New List(Of String)
        For Each searchResult In SearchResults
            Dim slideDeck = TryCast(searchResult.CachedItem.StoredItem, IStoredSlideDeck)
            If slideDeck IsNot Nothing Then
                slideDeckIds.Add(slideDeck.Id)
            End If
        Next

        Dim linkedSlidesHelper = LinkedSlidesCacheHelper.Build(localCache)
        ' Skips decks already present by IndexId, so running this twice adds no duplicates.
        SearchResults.AddRange(linkedSlidesHelper.GetSlideDecksReferencing(slideDeckIds).Where(Function(sd) Not SearchResults.Any(Function(sr) sr.CachedItem.IndexId = sd.IndexId)).Select(Function(slideDeck) New SearchResult(slideDeck)))
        Return Me
    End Function

    Private Sub AddOrUpdateDeckItemSearchResult(cachedItem As ICache(Of Storage.StoredContent.IStoredItem), itemIndex As Integer, alreadyAddedCachedItem As ISearchResult)
        Dim deckItemResult As DeckItemSearchResult = TryCast(alreadyAddedCachedItem, DeckItemSearchResult)

        ' An existing plain result is left unchanged, so a whole-item match takes precedence over
        ' per-item matches.
        If alreadyAddedCachedItem Is Nothing Then
            SearchResults.Add(New DeckItemSearchResult(cachedItem, itemIndex))
        ElseIf deckItemResult IsNot Nothing Then
            ' Keeps the smallest index: documents with ItemIndex 5 then 2 leave the result at 2.
            If itemIndex < deckItemResult.ItemIndex Then
                deckItemResult.ItemIndex = itemIndex
            End If
        End If
    End Sub

End Class

End Namespace
