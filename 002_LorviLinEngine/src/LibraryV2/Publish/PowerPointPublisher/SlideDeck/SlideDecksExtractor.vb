' Turns each non-empty PowerPoint section of a presentation into a stored slide deck, and Extract
' wraps each one with the slide range and tagger. Extract renders thumbnails once for all slides,
' then slices them per section using the section's first slide and slide count. The public
' single-section ExtractSection renders thumbnails only for that section's slides. Both paths
' collect slides by 1-based index and pass slides, thumbnails, section id and name to
' StoredSlideDeckFactory.Build, which is called through the type rather than the injected
' instance.
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Shape
Imports LorviLin.Engine.LibraryV2.Slides
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Common.Loggers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend Class SlideDecksExtractor

        Private ReadOnly _storedSlideDeckFactory As StoredSlideDeckFactory
        Private ReadOnly _slideTagger As ISlideTagger
        ''' <summary>
        ''' Passed unchanged to every deck this extractor builds.
        ''' </summary>
        Private ReadOnly _notifyWhenOutdated As Boolean

        Public Sub New(storedSlideDeckFactory As StoredSlideDeckFactory,
                       slideTagger As ISlideTagger, notifyWhenOutdated As Boolean)
            _storedSlideDeckFactory = storedSlideDeckFactory
            _slideTagger = slideTagger
            _notifyWhenOutdated = notifyWhenOutdated
        End Sub

        Public Function Extract(presentation As MsPowerPoint.Presentation, slideRange As MsPowerPoint.SlideRange) As List(Of ExtractedSlideDeck)
            Dim slides = presentation.Slides.ToList()
            ' Rendered once for the whole presentation, in slide order, so sections slice this
            ' list instead of rendering again.
            Dim allThumbnails = _storedSlideDeckFactory.GetThumbnails(slides)

            ' Section indices are 1-based, and empty sections give Nothing and are filtered out.
            ' The result can therefore be shorter than the section count, and is empty when there
            ' are no sections.
            Return Enumerable.Range(1, presentation.SectionProperties.Count) _
            .Select(Function(sectionIndex) Me.ExtractSection(presentation, sectionIndex, allThumbnails)) _
            .Where(Function(storedSlideDeck) storedSlideDeck Is Nothing = False) _
            .Select(Function(storedSlideDeck) New ExtractedSlideDeck(slideRange, storedSlideDeck, _slideTagger)) _
            .ToList
        End Function

        Private Function ExtractSection(presentation As MsPowerPoint.Presentation, sectionIndex As Integer,
                                         allThumbnails As List(Of Byte())) As IStoredSlideDeck
            Dim properties = presentation.SectionProperties
            Dim slidesCount = properties.SlidesCount(sectionIndex)
            If slidesCount = 0 Then Return Nothing
            Dim firstSlide = properties.FirstSlide(sectionIndex)
            ' For a section starting at slide 4 with 3 slides, Skip(3).Take(3) gives list entries
            ' 3 to 5, which are slides 4 to 6.
            Dim thumbnailsInSection = allThumbnails.Skip(firstSlide - 1).Take(slidesCount).ToList()
            Dim sectionSlides = GetStoredSlides(presentation, sectionIndex, slidesCount)
            Return BuildSlides(presentation, sectionIndex, sectionSlides, thumbnailsInSection)
        End Function

        ''' <summary>
        ''' Single-section entry point that renders thumbnails only for this section's slides.
        ''' </summary>
        Public Function ExtractSection(presentation As MsPowerPoint.Presentation, sectionIndex As Integer) As IStoredSlideDeck
            Dim properties = presentation.SectionProperties
            Dim slidesCount = properties.SlidesCount(sectionIndex)
            ' An empty section returns Nothing, so callers must check the result.
            If slidesCount = 0 Then Return Nothing
            Dim sectionSlides = GetStoredSlides(presentation, sectionIndex, slidesCount)
            Dim thumbnailsInSection = _storedSlideDeckFactory.GetThumbnails(sectionSlides)
            Return BuildSlides(presentation, sectionIndex, sectionSlides, thumbnailsInSection)
        End Function

        Private Function BuildSlides(presentation As MsPowerPoint.Presentation, sectionIndex As Integer,
                                     slides As List(Of MsPowerPoint.Slide), thumbnails As List(Of Byte())) _
            As IStoredSlideDeck
            Dim properties = presentation.SectionProperties
            Dim sectionId = properties.SectionID(sectionIndex)
            Dim sectionName = properties.Name(sectionIndex)
            Return StoredSlideDeckFactory.Build(slides, thumbnails, sectionId, sectionName, _slideTagger,
                                                _notifyWhenOutdated)
        End Function

        Private Shared Function GetStoredSlides(presentation As MsPowerPoint.Presentation, sectionIndex As Integer,
                                                slidesCount As Integer) As List(Of MsPowerPoint.Slide)
            Dim properties = presentation.SectionProperties
            Dim firstSlideIndex = properties.FirstSlide(sectionIndex)
            ' With first slide 4 and count 3, the range is 4, 5, 6, used directly as 1-based
            ' Slides indices.
            Return Enumerable.Range(firstSlideIndex, slidesCount) _
                .Select(Function(index) presentation.Slides(index)) _
                .ToList()
        End Function
    End Class
End Namespace
