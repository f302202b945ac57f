' Appends the appendix of a sample presentation: a section slide with check and comment info
' boxes, then two title-only slides. The first of these is registered with the TOC controller as
' the start of a subsection. The steps run synchronously, and a completed task is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOC
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddAppendix
    Implements ISampleDocumentOperation

    Private ReadOnly _tocController As PowerpointToolbox.TOCV3.TocController
    Private ReadOnly _titleOnlyLayout As CustomLayout

    Sub New(tocController As PowerpointToolbox.TOCV3.TocController, titleOnlyLayout As CustomLayout)
        Me._tocController = tocController
        Me._titleOnlyLayout = titleOnlyLayout
    End Sub

    Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        Dim sldCount As Integer
        Dim slides As Slides = newPresentation.Slides

        sldCount = slides.Count
        _tocController.InsertSectionSlide(sldCount + 1, Messages.Instance.SampleDocumentPPT.Appendix, True, True, True)
        ' The section slide was inserted at Count + 1, so it is now the last slide and is read
        ' here by index Count.
        Dim currentSlide As Slide = newPresentation.Slides(slides.Count)

        Dim yPos As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(currentSlide, Messages.Instance.SampleDocumentPPT.AppendixSlideCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(currentSlide, yPos + 10)

        slides.AddSlide(slides.Count + 1, _titleOnlyLayout)

        ' Count here is the index of the title-only slide just added, so the subsection begins on
        ' that slide and the second title-only slide follows it.
        _tocController.StartSubSection(slides.Count, Messages.Instance.SampleDocumentPPT.FirstAppendix, 1)


        slides.AddSlide(slides.Count + 1, _titleOnlyLayout)
        Return TaskExtensions2.CompletedTask
    End Function
End Class
End Namespace
