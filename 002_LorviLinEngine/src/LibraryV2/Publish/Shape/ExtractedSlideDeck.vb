' Pairs a live slide range with its stored slide-deck record and the slide tagger used with it.
' The suggestion variant is a new instance that keeps the same slides and tagger but wraps the
' current record in a StoredSuggestionSlideDeck carrying the target id and message, leaving this
' instance unchanged.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.Publish.Shape
    Friend Class ExtractedSlideDeck
        Private ReadOnly _slideRange As MsPowerPoint.SlideRange
        Private ReadOnly _slideTagger As ISlideTagger

        Public ReadOnly Property StoredItem As IStoredSlideDeck

        Public Sub New(slideRange As MsPowerPoint.SlideRange,
                       storedSlideDeck As IStoredSlideDeck,
                       slideTagger As ISlideTagger)
            _slideRange = slideRange
            _slideTagger = slideTagger
            StoredItem = storedSlideDeck
        End Sub

        Public Function ToExtractedSuggestionSlideDeck(
            suggestionTargetId As String,
            suggestionMessage As String) As ExtractedSlideDeck

            Return New ExtractedSlideDeck(_slideRange,
                                          New StoredSuggestionSlideDeck(StoredItem, suggestionTargetId, suggestionMessage),
                                          _slideTagger)
        End Function
    End Class
End Namespace
