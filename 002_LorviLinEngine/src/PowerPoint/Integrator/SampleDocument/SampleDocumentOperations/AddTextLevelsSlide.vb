' Appends a title-and-content slide titled with the text levels message and adds its check-info
' and comment boxes. It then fills the body with bullet text in which each line is indented one
' level deeper than the last. The work is synchronous and an already completed task is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddTextLevelsSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _titleAndContentLayout As CustomLayout

    Public Sub New(ByVal titleAndContentLayout As CustomLayout)
        _titleAndContentLayout = titleAndContentLayout
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher,
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync

        Dim textLevelsSlides As Slides = newPresentation.Slides
        Dim textLevelsSlide As Slide = textLevelsSlides.AddSlide(textLevelsSlides.Count + 1, _titleAndContentLayout)
        textLevelsSlide.SetTitle(Messages.Instance.SampleDocumentPPT.TextLevels, PpParagraphAlignment.ppAlignLeft)

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(textLevelsSlide,
                                                Messages.Instance.SampleDocumentPPT.TextLevelsSlideCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(textLevelsSlide, nextY + 10)

        CreateTextLevels(textLevelsSlide)


        Return TaskExtensions2.CompletedTask
    End Function

    Private Shared Sub CreateTextLevels(ByVal textLevelsSlide As Slide)
        Dim targetBodyTextRange As TextRange = SampleDocumentCreator.GetContentTextrange(textLevelsSlide)
        Dim i As Integer
        If targetBodyTextRange IsNot Nothing Then
            targetBodyTextRange.Text = Messages.Instance.SampleDocumentPPT.BulletRangeText
            i = 0
            ' Lines() with no arguments covers every displayed line of the range, so a wrapped
            ' paragraph counts once per line. The counter gives the first line indent level 1, the
            ' second level 2, the third level 3, and so on.
            For Each txtLine As TextRange In targetBodyTextRange.Lines(, )
                i += 1
                txtLine.IndentLevel = i
            Next
        End If

    End Sub
End Class
End Namespace
