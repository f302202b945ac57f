' Appends a section divider slide named with the default format message, using the TocController
' through the dispatcher. It then adds check-info and comment boxes to the slide at index 3. An
' already completed task is returned once the boxes are placed.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddSectionDefaultFormat
    Implements ISampleDocumentOperation

    Private ReadOnly _tocController As TocController

    Public Sub New(ByVal tocController As TocController)
        _tocController = tocController
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher,
                                 ByVal newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        ' The insertion goes through dispatcher.Dispatch, while the text boxes below are added
        ' directly on the calling thread.
        dispatcher.Dispatch(Sub() InsertSectionSlide(newPresentation))

        ' The boxes go on the slide at index 3, a fixed position that does not depend on where the
        ' section slide was appended.
        Dim secondSlide As Slide = newPresentation.Slides(3)

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(secondSlide,
                                                                            Messages.Instance.SampleDocumentPPT.DividerSlideCheckInfo, 0)

        SampleDocumentCreator.CreateCommentInfoTextBox(secondSlide, nextY + 10)

        Return TaskExtensions2.CompletedTask
    End Function

    Private Sub InsertSectionSlide(ByVal presentation As Presentation)
        _tocController.InsertSectionSlide(presentation.Slides.Count + 1, Messages.Instance.SampleDocumentPPT.DefaultFormat, True, False,
                                          True)
    End Sub

End Class
End Namespace
