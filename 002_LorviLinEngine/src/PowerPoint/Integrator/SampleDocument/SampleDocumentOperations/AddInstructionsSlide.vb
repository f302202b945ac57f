' Inserts a title-and-content slide as the very first slide, titled Instructions, and fills its
' body placeholder with the instructions text, aligned left. Unlike the other operations, it adds
' no check-info or comment box. The work is synchronous and an already completed task is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddInstructionsSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _titleAndContentLayout As CustomLayout

    Public Sub New(ByVal titleAndContentLayout As CustomLayout)
        _titleAndContentLayout = titleAndContentLayout
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher, _
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        ' Index 1 puts this slide before every existing slide and moves each of them back by one.
        Dim instructionsSlide As Slide = newPresentation.Slides.AddSlide(1,
                                            _titleAndContentLayout)
        instructionsSlide.SetTitle("Instructions", PpParagraphAlignment.ppAlignLeft)

        CreateInstructions(instructionsSlide)


        Return TaskExtensions2.CompletedTask
    End Function

    Private Shared Sub CreateInstructions(ByVal instructionsSlide As Slide)
        Dim bodyTextRange As TextRange = SampleDocumentCreator.GetContentTextrange(instructionsSlide)

        ' When no body text range is returned, the slide keeps only its title.
        If bodyTextRange IsNot Nothing Then
            With bodyTextRange
                .Text = Messages.Instance.SampleDocumentPPT.InstructionsSlideText
                .ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignLeft
            End With
        End If
    End Sub
End Class
End Namespace
