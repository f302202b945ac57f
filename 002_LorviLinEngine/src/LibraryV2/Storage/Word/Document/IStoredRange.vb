' A stored Word range item, marked for JSON in the library cache, carrying a bookmark name.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.Word.Document

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredRange
        Inherits IStoredItem

        Property BookmarkName As String

    End Interface

End Namespace
