' A stored Word document item, marked for JSON in the library cache, carrying its page count.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.Word.Document

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredDocument
        Inherits IStoredItem

        Property PagesCount As Integer

    End Interface

End Namespace
