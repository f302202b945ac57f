Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.LocalCache
	Public Interface ICachedStorageUnit
		Inherits IStorageUnit

		Property LibraryRoot() As ILibraryRoot

		Sub Update(newModificationDate As Date)
		Function GetContentFile() As IO.FileInfo
		''' <summary>
		''' GetContentFile returns a single FileInfo; this tells whether more than one content file
		''' exists.
		''' </summary>
		Function HasMultipleContentFiles() As Boolean
		Function GetStoredItems() As List(Of IStoredItem)
		Function GetStoredItem(storedItemId As String) As IStoredItem

	End Interface
End Namespace
