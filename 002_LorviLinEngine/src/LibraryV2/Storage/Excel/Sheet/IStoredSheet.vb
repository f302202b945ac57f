' Stored Excel sheet item, JSON-serialized in the library cache, with a settable sheet index.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Attributes

Namespace LibraryV2.Storage.Excel.Sheet

	<SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
	Public Interface IStoredSheet
		Inherits IStoredItem

		Property SheetIndex As Integer

	End Interface
End Namespace
