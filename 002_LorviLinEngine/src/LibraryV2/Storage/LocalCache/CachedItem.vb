' Wraps one stored item together with the cached storage unit that holds it. It gives each pair a
' composite index key and derives display metadata and the local folder from that unit.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions

Namespace LibraryV2.Storage.LocalCache
    Friend Class CachedItem(Of T As IStoredItem)
        Implements ICache(Of T)

        Public ReadOnly Property IndexId As String Implements ICache(Of T).IndexId
        Public ReadOnly Property StoredItem As T Implements ICache(Of T).StoredItem
        Public ReadOnly Property CachedStorageUnit As ICachedStorageUnit Implements ICache(Of T).CachedStorageUnit

        Public Sub New(cachedStorageUnit As ICachedStorageUnit, storedItem As T)
            Me.StoredItem = storedItem
            Me.CachedStorageUnit = cachedStorageUnit
            ' The key joins the unit id and the item id with a comma, so the same item id under
            ' two different units yields two distinct keys, e.g. "<unit guid>,item7".
            IndexId = $"{cachedStorageUnit.Id},{storedItem.Id}"
        End Sub

        Public Function GetStoredItemMetadata() As String Implements ICache(Of T).GetStoredItemMetadata
            Dim folderFriendlyPath = CachedStorageUnit.LibraryRoot.ComputeFriendlyPath(CachedStorageUnit.DistantPath.PathAsString)
            Return $"{folderFriendlyPath}/{StoredItem.Name}"
        End Function

        Public Function GetCacheFolder() As IO.DirectoryInfo Implements ICache(Of T).GetCacheFolder
            Return CachedStorageUnit.LocalFolder
        End Function
    End Class
End Namespace
