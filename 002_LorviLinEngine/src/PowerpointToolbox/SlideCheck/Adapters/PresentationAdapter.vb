Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject

Namespace PowerpointToolbox.SlideCheck.Adapters

    ''' <summary>
    ''' The presentation as the slide check sees it: its slides, page setup and designs, each
    ''' wrapped in its adapter once and kept, so the checkers share one view of the deck.
    ''' </summary>
    Friend Class PresentationAdapter
        Inherits OfficeDispatcher
        Implements IPresentationAdapter

        Private _allSlides As List(Of ISlideAdapter)
        Private _designs As List(Of IDesignAdapter)
        Private _pageSetup As IPageSetupAdapter

        Public ReadOnly Property Presentation As Microsoft.Office.Interop.PowerPoint.Presentation

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            Me.Presentation = presentation
        End Sub

        Public ReadOnly Property AllSlides As List(Of ISlideAdapter) Implements IPresentationAdapter.AllSlides
            Get
                If _allSlides Is Nothing Then _allSlides = Dispatch(Function() Presentation.Slides.Cast(Of Microsoft.Office.Interop.PowerPoint.Slide)().Select(Function(slide) CType(New SlideAdapter(slide, Me), ISlideAdapter)).ToList())
                Return _allSlides
            End Get
        End Property

        ''' <summary>
        ''' Agenda slides and section or subsection dividers are left out: the agenda builds them.
        ''' </summary>
        Public ReadOnly Property SlidesWithoutToc As List(Of ISlideAdapter) Implements IPresentationAdapter.SlidesWithoutToc
            Get
                Return AllSlides.Where(Function(slide) Not slide.IsTocSlide).ToList()
            End Get
        End Property

        Public ReadOnly Property PageSetup As IPageSetupAdapter Implements IPresentationAdapter.PageSetup
            Get
                If _pageSetup Is Nothing Then _pageSetup = New PageSetupAdapter(Dispatch(Function() Presentation.PageSetup))
                Return _pageSetup
            End Get
        End Property

        Public ReadOnly Property Designs As List(Of IDesignAdapter) Implements IPresentationAdapter.Designs
            Get
                If _designs Is Nothing Then _designs = Dispatch(Function() Presentation.Designs.Cast(Of Microsoft.Office.Interop.PowerPoint.Design)().Select(Function(design) CType(New DesignAdapter(design, Me), IDesignAdapter)).ToList())
                Return _designs
            End Get
        End Property

        ''' <summary>
        ''' Replaces the outdated slide with the library's current version of its deck.
        ''' </summary>
        Public Sub UpdateLibrarySlide(outdatedSlideIndex As Integer, upToDateSlidesInLibrary As ICache(Of IStoredSlideDeck)) Implements IPresentationAdapter.UpdateLibrarySlide
            Dim slideToReplace = Dispatch(Function() Presentation.Slides(outdatedSlideIndex))
            SlidesInserter.InsertAndReplaceAsync(slideToReplace, upToDateSlidesInLibrary).Wait()
            _allSlides = Nothing
        End Sub

        Public Sub [Select](slideIndexes As Integer()) Implements IPresentationAdapter.Select
            Dispatch(Sub() Presentation.Slides.Range(slideIndexes).Select())
        End Sub
    End Class

End Namespace
