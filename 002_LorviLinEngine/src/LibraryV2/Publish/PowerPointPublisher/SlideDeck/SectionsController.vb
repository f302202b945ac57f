' Rebuilds the PowerPoint sections of a working-copy presentation before it is published. Either
' every slide gets its own section, or every slide falls into a single section. In both cases each
' section is named after the title of its first slide, made compatible with PowerPoint naming.
' When sections already exist, all sections but the first are removed and the first one is renamed
' and reused.
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Public Class SectionsController
        Public Shared Sub CreateOneSectionPerSlide(sourceCopy As Presentation)
            Dim sourceSlides = sourceCopy.Slides
            Dim sectionProperties = sourceCopy.SectionProperties

            ' With no sections, one section is added before each slide. For example, 3 slides give
            ' 3 sections, each named after its slide.
            If sectionProperties.Count = 0 Then
                For index = 1 To sourceSlides.Count
                    AddSectionBeforeSlide(sectionProperties, index, sourceSlides(index))
                Next
            Else
                ' With existing sections, the first one is kept, renamed after slide 1 and so
                ' covers it, and new sections start at slide 2. For example, 3 slides in 2
                ' sections become 3 sections.
                RemoveSectionsButFirstOne(sectionProperties)
                sectionProperties.Rename(1, GetSectionName(sourceSlides(1)))

                For index = 2 To sourceSlides.Count
                    AddSectionBeforeSlide(sectionProperties, index, sourceSlides(index))
                Next
            End If
        End Sub

        Public Shared Function AddSectionBeforeSlide(sectionProperties As SectionProperties, slideIndex As Integer, slide As Slide) As Integer
            ' Returns the index PowerPoint gives the new section.
            Return sectionProperties.AddBeforeSlide(slideIndex, GetSectionName(slide))
        End Function

        Public Shared Sub GroupAllSlidesInOneSection(sourceCopy As Presentation)
            Dim sourceSlides = sourceCopy.Slides
            ' An empty presentation is left untouched, which also protects the read of slide 1
            ' below.
            If sourceSlides.Count = 0 Then
                Return
            End If

            Dim sectionProperties = sourceCopy.SectionProperties
            Dim firstSlide = sourceSlides(1)

            If sectionProperties.Count = 0 Then
                AddSectionBeforeSlide(sectionProperties, firstSlide.SlideIndex, firstSlide)
            Else
                RemoveSectionsButFirstOne(sectionProperties)
                sectionProperties.Rename(1, GetSectionName(firstSlide))
            End If
        End Sub

        Private Shared Sub RemoveSectionsButFirstOne(sectionProperties As SectionProperties)
            ' The loop bound is read once, so it runs Count-1 times. Each Delete of section 2
            ' shifts the next section into position 2. Passing False keeps the slides, which join
            ' the preceding section.
            For index = 2 To sectionProperties.Count
                sectionProperties.Delete(2, False)
            Next
        End Sub

        Private Shared Function GetSectionName(slide As Slide) As String
            Dim title = StoredSlideDeckFactory.GetSlideTitle(slide)

            If String.IsNullOrEmpty(title) Then
                ' Slides without a title still get a non-empty name before the compatibility step.
                title = "###UNTITLED###"
            End If

            Return PowerPointCompatibleNameMaker.MakeCompatible(title)
        End Function
    End Class
End Namespace
