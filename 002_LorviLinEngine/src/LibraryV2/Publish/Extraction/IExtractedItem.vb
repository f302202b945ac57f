' Wraps a typed stored item and applies metadata given a distant unit path.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.Extraction
	Friend Interface IExtractedItem(Of T As IStoredItem)

		ReadOnly Property StoredItem As T

		Sub ApplyMetadata(distantStorageUnitPath As String)

	End Interface
End Namespace
