' Counts how often each stored item is inserted, keyed by item id, and ranks the most-inserted
' items that are still present in the local cache. The dictionary is loaded lazily on first access
' through the persistence object and written back in full after every increment.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Logging

Namespace LibraryV2.Storage.LocalCache
    Public Class InsertionsCounter
        Implements IInsertionsCounter

        Private ReadOnly _persistance As IInsertionsCounterPersistance
        Private ReadOnly _localCache As ILocalCache

        Private _insertionsCountByStoredItemId As IDictionary(Of String, Integer)

        Private ReadOnly Property InsertionsCountByStoredItemId As IDictionary(Of String, Integer)
            Get
                ' Lazy load: the first read triggers Load, and after that the same dictionary is
                ' reused for the life of the instance.
                If _insertionsCountByStoredItemId Is Nothing Then
                    Load()
                End If

                Return _insertionsCountByStoredItemId
            End Get
        End Property

        Public Sub New(persistance As IInsertionsCounterPersistance, localCache As ILocalCache)
            _persistance = persistance
            _localCache = localCache
        End Sub

        Private Sub Load()
            Try
                _insertionsCountByStoredItemId = _persistance.Load()
            Catch ex As Exception
                Log.Error("Failed to load insertions counter", ex)
                ' A failed load falls back to an empty dictionary, so counting restarts from zero
                ' and the next save passes only the new counts.
                _insertionsCountByStoredItemId = New Dictionary(Of String, Integer)
            End Try
        End Sub

        Public Sub IncrementCounter(storedItem As IStoredItem) Implements IInsertionsCounter.IncrementCounter
            Dim currentCounter = 0

            Dim storedItemId = storedItem.Id
            ' For an id not seen before, currentCounter stays 0, so the first insertion stores 1;
            ' an id at 4 becomes 5.
            InsertionsCountByStoredItemId.TryGetValue(storedItemId, currentCounter)
            InsertionsCountByStoredItemId(storedItemId) = currentCounter + 1

            _persistance.Save(InsertionsCountByStoredItemId)
        End Sub

        Public Function GetMostInserted(numberOfItems As Integer) As IEnumerable(Of String) Implements IInsertionsCounter.GetMostInserted
            ' Ids whose item is no longer in the cache are dropped, and ties in count are broken
            ' by item name. For example, counts {a:3, b:5, c:3} give b, then a and c in name
            ' order.
            Return InsertionsCountByStoredItemId _
                    .Where(Function(kvp) _localCache.GetCachedStorageUnitContainingStoredItem(kvp.Key) IsNot Nothing) _
                    .OrderByDescending(Function(kvp) kvp.Value) _
                    .ThenBy(Function(kvp) GetStoredItemName(kvp.Key)) _
                    .Select(Function(kvp) kvp.Key) _
                    .Take(numberOfItems)
        End Function

        Private Function GetStoredItemName(storedItemId As String) As String
            Return _localCache.GetCachedStorageUnitContainingStoredItem(storedItemId) _
                        .GetStoredItem(storedItemId) _
                        .Name
        End Function
    End Class
End Namespace
