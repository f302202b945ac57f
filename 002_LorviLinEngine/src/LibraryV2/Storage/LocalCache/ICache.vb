Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.LocalCache
	''' <summary>
	''' Out makes T covariant, so an ICache(Of IStoredSheet) can be used as an ICache(Of
	''' IStoredItem).
	''' </summary>
	Public Interface ICache(Of Out T As IStoredItem)

		Function GetStoredItemMetadata() As String
		Function GetCacheFolder() As IO.DirectoryInfo

	End Interface
End Namespace
