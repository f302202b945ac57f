Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.LocalCache
	''' <summary>
	''' Out makes T covariant, so an ICache(Of IStoredSheet) can be used as an ICache(Of
	''' IStoredItem).
	''' </summary>
	Public Interface ICache(Of Out T As IStoredItem)

		''' <summary>
		''' The unit Guid and the item id, so one item id in two units gives two keys.
		''' </summary>
		ReadOnly Property IndexId As String
		ReadOnly Property StoredItem As T
		ReadOnly Property CachedStorageUnit As ICachedStorageUnit

		Function GetStoredItemMetadata() As String
		Function GetCacheFolder() As IO.DirectoryInfo

	End Interface
End Namespace
