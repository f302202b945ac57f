' Appends a title-only slide titled with the print message and writes the print text into its body
' placeholder when one is found. It then adds the check-info box, with the comment box 10 units
' below it. The work is synchronous and an already completed task is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddPrintSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _titleOnlyLayout As CustomLayout

    Public Sub New(ByVal titleOnlyLayout As CustomLayout)
        _titleOnlyLayout = titleOnlyLayout
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher,
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync

        Dim shapesSlides As Slides = newPresentation.Slides
        Dim printSlide As Slide = shapesSlides.AddSlide(shapesSlides.Count + 1, _titleOnlyLayout)

        printSlide.SetTitle(Messages.Instance.SampleDocumentPPT.Print, PpParagraphAlignment.ppAlignLeft)

        ' The Nothing check lets the slide be built without body text when no content range is
        ' returned. The title and the info boxes are added either way.
        Dim bodyTextRange As TextRange = SampleDocumentCreator.GetContentTextrange(printSlide)

        If bodyTextRange IsNot Nothing Then
            bodyTextRange.Text = Messages.Instance.SampleDocumentPPT.PrintText
        End If

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(printSlide,
                                                                            Messages.Instance.SampleDocumentPPT.PrintSlideCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(printSlide, nextY + 10)

        Return TaskExtensions2.CompletedTask
    End Function

End Class
End Namespace
