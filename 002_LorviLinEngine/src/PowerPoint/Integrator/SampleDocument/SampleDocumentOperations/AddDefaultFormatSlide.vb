' Appends a title-only slide with an empty, left-aligned title, then stacks two boxes on it: a
' check-info box at offset 0 and a comment box under it. The work runs synchronously on the
' calling thread and an already completed task is returned. The dispatcher is not used.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddDefaultFormatSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _titleOnlyLayout As CustomLayout

    Public Sub New(ByVal titleOnlyLayout As CustomLayout)
        _titleOnlyLayout = titleOnlyLayout
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher,
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync

        Dim formatSlides As Slides = newPresentation.Slides
        ' Count + 1 appends the slide at the end, after any slides that earlier operations added.
        Dim defaultFormatSlide As Slide = formatSlides.AddSlide(formatSlides.Count + 1, _titleOnlyLayout)
        defaultFormatSlide.SetTitle(String.Empty, PpParagraphAlignment.ppAlignLeft)

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(defaultFormatSlide,
                                                                            Messages.Instance.SampleDocumentPPT.DefaultSlideFormatCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(defaultFormatSlide, nextY + 10)

        Return TaskExtensions2.CompletedTask
    End Function
End Class
End Namespace
