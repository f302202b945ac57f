' Three sample-document steps that run synchronously on a freshly copied presentation and return
' an already completed task. The first removes every slide except the first. The second writes
' numbered reminder text into the first slide's non-title footer shapes. The third sets the first
' slide's title and adds the check and comment info boxes. All three address slide 1 by index, so
' the presentation needs at least one slide.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Misc
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations

    Public Class RemoveAllButTitleSlide
        Implements ISampleDocumentOperation

        Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As System.Threading.Tasks.Task Implements ISampleDocumentOperation.ExecuteAsync
            Dim slides As Slides = newPresentation.Slides
            Dim slidesCount As Integer = slides.Count
            ' Deletes from the last index down to 2, so removing a slide never shifts an index
            ' still to be visited; 5 slides delete 5, 4, 3, 2, and a single slide skips the loop.
            For i As Integer = slidesCount To 2 Step -1
                slides(i).Delete()
            Next
            Return TaskExtensions2.CompletedTask
        End Function

    End Class

    Public Class FillFooterShapesWithDefaultText
        Implements ISampleDocumentOperation

        Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
            Dim firstSlideTitleShapes As Dictionary(Of String, Shape) = FooterWrapper.GetAllTitleShapes(newPresentation.Slides(1))
            ' Only non-title shapes advance the counter, so title, A and B give texts ending in 1
            ' and 2, numbered in the dictionary's enumeration order.
            Dim counter As Integer = 0
            For Each shape As Shape In firstSlideTitleShapes.Values
                If Not shape.IsTitlePlaceholder Then
                    counter += 1
                    Dim textFrame As TextFrame = shape.TextFrame
                    Dim textRange As TextRange = textFrame.TextRange
                    textRange.Text = $"{Messages.Instance.SampleDocumentPPT.CoverReminder}{counter}"
                End If
            Next
            Return TaskExtensions2.CompletedTask
        End Function
    End Class

    Public Class UpdateTitleSlide
        Implements ISampleDocumentOperation

        Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
            Dim titleSlide As Slide = newPresentation.Slides(1)
            titleSlide.SetTitle(Messages.Instance.SampleDocumentPPT.PresentationTitle, PpParagraphAlignment.ppAlignLeft)
            ' The check box starts at Y 0 and returns its bottom Y, and the comment box is placed
            ' 10 points below that.
            Dim bottomYCoordinate = SampleDocumentCreator.CreateCheckInfoTextBox(titleSlide, Messages.Instance.SampleDocumentPPT.CoverSlideCheckInfo, 0)
            SampleDocumentCreator.CreateCommentInfoTextBox(titleSlide, bottomYCoordinate + 10)
            Return TaskExtensions2.CompletedTask
        End Function

    End Class

End Namespace
