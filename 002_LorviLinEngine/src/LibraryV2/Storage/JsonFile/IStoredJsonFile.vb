' Stored JSON file item, serialized in the library cache, exposing its content as an untyped
' Object.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Attributes

Namespace LibraryV2.Storage.JsonFile
	<SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
	Public Interface IStoredJsonFile
		Inherits IStoredItem

		ReadOnly Property JsonFileContent As Object

	End Interface
End Namespace
