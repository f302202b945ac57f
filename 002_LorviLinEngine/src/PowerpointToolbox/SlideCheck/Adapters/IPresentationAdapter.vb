' Wraps a presentation for slide checks, with all slides, SlidesWithoutToc as a separate list,
' page setup and designs. UpdateLibrarySlide takes an outdated slide's index and the library cache
' of up-to-date slide decks, and Select takes an array of slide indexes.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface IPresentationAdapter
        ReadOnly Property SlidesWithoutToc As List(Of ISlideAdapter)
        ReadOnly Property AllSlides As List(Of ISlideAdapter)
        ReadOnly Property PageSetup As IPageSetupAdapter
        ReadOnly Property Designs As List(Of IDesignAdapter)
        Sub UpdateLibrarySlide(outdatedSlideIndex As Integer, upToDateSlidesInLibrary As ICache(Of IStoredSlideDeck))
        Sub [Select](slideIndexes As Integer())
    End Interface
End Namespace
