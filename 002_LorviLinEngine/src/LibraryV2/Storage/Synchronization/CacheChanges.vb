' Holds the outcome of comparing a local cache with distant storage: cached units to drop, and
' distant units to add, each mapped to the library root it belongs to.
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace LibraryV2.Storage.Synchronization

    Friend Class CacheChanges
        Implements ICacheChanges

        Public ReadOnly Property UnitsToRemove As New List(Of LocalCache.ICachedStorageUnit) Implements ICacheChanges.UnitsToRemove
        Public ReadOnly Property UnitsToAdd As New Dictionary(Of DistantUnits.IDistantStorageUnit, ILibraryRoot) Implements ICacheChanges.UnitsToAdd

        Public Sub Add(cacheChanges As CacheChanges)
            UnitsToRemove.AddRange(cacheChanges.UnitsToRemove)
            For Each element In cacheChanges.UnitsToAdd
                ' Indexer assignment instead of Add, so a distant unit already present takes the
                ' incoming root rather than throwing.
                UnitsToAdd(element.Key) = element.Value
            Next
        End Sub

    End Class

End Namespace
