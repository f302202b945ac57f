' Validates a presentation's print layout and returns user-facing messages for each rule broken.
' It covers table-of-contents slide grouping and facing-page placement, using a FacingPages helper
' built from the presentation. Check clears and refills one shared error list and returns that
' list itself, so a later call also changes an earlier result. The section/subsection rule runs
' only when the print settings enable removing redundant sections.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.Print
Friend Class PresentationChecker

    Private ReadOnly FacingPages As FacingPages
    Private ReadOnly Errors As New List(Of String)

    Friend Sub New(ByVal presentation As Presentation)
        FacingPages = New FacingPages(presentation)
    End Sub

    Friend Function Check() As IEnumerable(Of String)

        Errors.Clear()

        CheckToc()

        CheckFirstSlideIsNotAFacingPage()
        CheckNoConsecutiveFacingPages()
        If FacingPages.PrintSettings.RemoveRedundantSections Then CheckNoFacingPageBetweenASectionAndASubsection()

        Return Errors
    End Function

#Region "Toc"
    ''' <summary>
    ''' Slides tagged TOCSLIDE must form one unbroken run. With tags on slides 2, 3 and 5, slide 4
    ''' sets the second flag and slide 5 adds one error and ends the scan, so at most one message is
    ''' produced.
    ''' </summary>
    Private Sub CheckToc()

        Dim foundTocSlide As Boolean = False
        Dim foundAnythingButTocSlide As Boolean = False
        For Each slide As Slide In FacingPages.PresentationSlides
            If TagKeys.SlideTags.SlideHasTag(slide, "TOCSLIDE") Then
                If foundAnythingButTocSlide Then
                    Errors.Add(Messages.PowerPoint.Print.TocSlidesMustBeConsecutive)
                    Exit For
                Else
                    foundTocSlide = True
                End If
            ElseIf foundTocSlide Then
                foundAnythingButTocSlide = True
            End If
        Next
    End Sub

#End Region

#Region "Facing Pages Consistency"

    Private Sub CheckFirstSlideIsNotAFacingPage()
        If FacingPages.IsFacingPage(1) Then Errors.Add(Messages.PowerPoint.Print.FacingPage.FirstSlideCannotBeAFacingPage)
    End Sub

    ''' <summary>
    ''' Starts at slide 2 with the flag clear, so slide 1 never forms a pair; a facing first slide
    ''' is reported by the previous check. Facing pages at 3, 4 and 5 report the pairs (3, 4) and
    ''' (4, 5).
    ''' </summary>
    Private Sub CheckNoConsecutiveFacingPages()

        Dim foundFacingPage As Boolean = False

        For i As Integer = 2 To FacingPages.PresentationSlides.Count
            Dim isFacingPage As Boolean = FacingPages.IsFacingPage(i)
            If (foundFacingPage AndAlso isFacingPage) Then
                Errors.Add(String.Format(Messages.PowerPoint.Print.FacingPage.TwoConsecutiveFacingPages, i - 1, i))
            End If
            foundFacingPage = isFacingPage
        Next
    End Sub

    ''' <summary>
    ''' For a SECTION slide at index n, reports slide n+1 when it is a facing page and slide n+2 is
    ''' a SUBSECTION. The loop stops once n+2 passes the slide count, because later slides lack two
    ''' followers.
    ''' </summary>
    Private Sub CheckNoFacingPageBetweenASectionAndASubsection()
        With FacingPages.PresentationSlides
            For Each slide As Slide In FacingPages.PresentationSlides
                Dim index = slide.SlideIndex
                If index + 2 > .Count Then Exit Sub
                If TagKeys.SlideTags.SlideHasTag(slide, "SECTION") Then
                    If TagKeys.SlideTags.SlideHasTag(.Item(index + 1), "LorviLinPrintFacingPage") _
                    AndAlso TagKeys.SlideTags.SlideHasTag(.Item(index + 2), "SUBSECTION") Then
                        Errors.Add(String.Format(Messages.PowerPoint.Print.FacingPage.FacingBetweenSectionAndSubsection, index + 1))
                    End If
                End If
            Next
        End With
    End Sub

#End Region

End Class
End Namespace
