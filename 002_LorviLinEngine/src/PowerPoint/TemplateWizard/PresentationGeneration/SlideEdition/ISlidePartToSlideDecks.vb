' Resolves one SlidePart to a list of stored slide decks, each wrapped in an ICache of
' IStoredSlideDeck.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    Public Interface ISlidePartToSlideDecks
        Function GetSlideDecks(slidePart As SlidePart) As List(Of ICache(Of IStoredSlideDeck))
    End Interface

End Namespace
