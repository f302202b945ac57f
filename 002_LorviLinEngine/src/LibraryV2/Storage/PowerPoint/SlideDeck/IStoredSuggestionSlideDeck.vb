' Extends the stored slide deck with a suggestion target id and a message, under the same JSON
' marker.
Imports LorviLin.Common.Attributes

Namespace LibraryV2.Storage.PowerPoint.SlideDeck
    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredSuggestionSlideDeck
        Inherits IStoredSlideDeck

        Property SuggestionTargetId As String
        Property SuggestionMessage As String
    End Interface
End Namespace
