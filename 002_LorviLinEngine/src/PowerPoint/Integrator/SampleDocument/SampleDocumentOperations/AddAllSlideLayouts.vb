' Appends the layout showcase of a sample presentation: a section slide with a layout dropdown
' preview, then one slide for each custom layout of the first design's slide master. Layouts the
' TOC controller already uses for title, TOC, section and subsection slides are skipped. All work
' runs synchronously on the calling thread, and a completed task is returned, so the slides are
' already in place when the caller awaits it.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.TOC
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddAllSlideLayouts
    Implements ISampleDocumentOperation

    Private ReadOnly _tocController As PowerpointToolbox.TOCV3.TocController

    Public Sub New(tocController As PowerpointToolbox.TOCV3.TocController)
        Me._tocController = tocController
    End Sub

    Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        Dim sldCount As Integer
        Dim slides As Slides = newPresentation.Slides

        sldCount = slides.Count
        ' The section slide is inserted at Count + 1, at the end, and the next line relies on it
        ' being the last slide afterwards.
        _tocController.InsertSectionSlide(sldCount + 1, Messages.Instance.SampleDocumentPPT.SlideLayouts, True, False, True)
        Dim layoutsDropdownPreview = New LayoutsDropdownPreview(slides(slides.Count))
        layoutsDropdownPreview.CreateLayoutDropdown()

        Dim slideMaster As CustomLayout
        For Each slideMaster In newPresentation.Designs(1).SlideMaster.CustomLayouts
            'slide layout excluded
            Dim excludedLayout As String() =
                {_tocController.Toc.tocOptions.UsedSlideLayouts.TitleSliLayout.LayoutName,
                 _tocController.Toc.tocOptions.UsedSlideLayouts.TocSlidesLayout.LayoutName,
                 _tocController.Toc.tocOptions.UsedSlideLayouts.SectionLayout.LayoutName,
                 _tocController.Toc.tocOptions.UsedSlideLayouts.SubsectionLayout.LayoutName}

            Dim layoutName As String = slideMaster.Name

            ' Contains on a String array uses an exact, case-sensitive match, so only layouts
            ' named exactly like one of the four used layouts are skipped.
            If excludedLayout.Contains(layoutName) Then
                Continue For
            End If

            Dim currentSlide As Slide = slides.AddSlide(slides.Count + 1, slideMaster)
            currentSlide.SetTitle(layoutName, PpParagraphAlignment.ppAlignLeft)
            ' The check-info box starts at y 0 and returns the y position below it, so the comment
            ' box sits 10 points beneath it.
            Dim yPos As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(currentSlide, Messages.Instance.SampleDocumentPPT.LayoutsSlideCheckInfo, 0)
            SampleDocumentCreator.CreateCommentInfoTextBox(currentSlide, yPos + 10)
        Next


        Return TaskExtensions2.CompletedTask
    End Function
End Class
End Namespace
