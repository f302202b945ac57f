' Locally cached copy of a storage unit: library root, Guid id, hidden flag, local folder, parent
' path, last editor and modification date, with access to its cached and stored items and its
' content file.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.LocalCache
	Public Interface ICachedStorageUnit
		Inherits IStorageUnit

		Property LibraryRoot() As ILibraryRoot
		ReadOnly Property ModificationDate As Date
		ReadOnly Property IsHidden As Boolean
		ReadOnly Property Id As Guid
		ReadOnly Property NameWithoutExtension As String
		ReadOnly Property LocalFolder As IO.DirectoryInfo
		ReadOnly Property ParentFolderPath As StructuredPath
		ReadOnly Property CachedItems As IEnumerable(Of ICache(Of IStoredItem))
		ReadOnly Property LastEditor As String

		''' <summary>
		''' Only the modification date changes through Update; LibraryRoot has its own setter.
		''' </summary>
		Sub Update(newModificationDate As Date)
		Function GetContentFile() As IO.FileInfo
		Function HasMultipleContentFiles() As Boolean
		Function GetStoredItems() As List(Of IStoredItem)
		Function GetStoredItem(storedItemId As String) As IStoredItem

	End Interface
End Namespace
