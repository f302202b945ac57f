' Appends a footnote demonstration slide to a sample presentation. The slide, its title and its
' info text boxes are created directly, while the body text and its footnotes are filled in
' through the dispatcher. Fill works through the PowerPoint selection. It places a footnote at
' each marker character in the body text and numbers the appended footnote labels from 1.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
    Public Class AddFootnoteSlide
        Implements ISampleDocumentOperation

        Private ReadOnly _titleAndContentLayout As CustomLayout

        Public Sub New(titleAndContentLayout As CustomLayout)
            _titleAndContentLayout = titleAndContentLayout
        End Sub
        Public Function ExecuteAsync(dispatcher As IThreadDispatcher, presentation As Presentation) As Task _
                     Implements ISampleDocumentOperation.ExecuteAsync

            Dim slides = presentation.Slides
            Dim slide = slides.AddSlide(slides.Count + 1, _titleAndContentLayout)
            slide.SetTitle(Messages.Instance.SampleDocumentPPT.Footnotes, PpParagraphAlignment.ppAlignLeft)

            ' The returned value serves as a vertical position, so the comment box is placed 10
            ' units below the check-info box.
            Dim y As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(slide, Messages.Instance.SampleDocumentPPT.FootnotesSlideCheckInfo, 0)
            SampleDocumentCreator.CreateCommentInfoTextBox(slide, y + 10)
            dispatcher.Dispatch(Sub() Fill(slide))
            ' Returns at once; the task completes without waiting for the dispatched Fill to run.
            Return TaskExtensions2.CompletedTask

        End Function

        Private Shared Sub Fill(slide As Slide)

            Dim textRange As TextRange = SampleDocumentCreator.GetContentTextrange(slide)
            If (textRange Is Nothing) Then Exit Sub

            textRange.Text = Messages.Instance.SampleDocumentPPT.FootnotesSlideText
            textRange.ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignLeft

            ' The slide is selected before its text ranges, so the later selections that
            ' InsertFootnoteOn reads land on this slide.
            slide.Select()

            Dim slideFrame As TextRange = textRange.Find(ChrW(&H200E), 0, MsoTriState.msoFalse, MsoTriState.msoFalse)
            Dim footnoteIndex = 1
            Do Until slideFrame Is Nothing
                slideFrame.Select()
                Footnotes.FootnoteModule.InsertFootnoteOn(slide.Application.TryGetSelection(), slide)
                ' Appends the label and running number after the current selection, so the second
                ' marker gets " <label> 2".
                slide.Application.TryGetSelection().TextRange.InsertAfter(
                    String.Format(" {0} {1}",
                                  Messages.Instance.SampleDocumentPPT.FootnotesShapeText,
                                  footnoteIndex))
                ' Searches again from the end of the last match, so each marker is handled once;
                ' the loop ends when Find returns Nothing.
                slideFrame = textRange.Find(ChrW(&H200E), slideFrame.End(), MsoTriState.msoFalse, MsoTriState.msoFalse)
                footnoteIndex = footnoteIndex + 1
            Loop
        End Sub
    End Class
End Namespace
