' Inserts the global table-of-contents slide at position 3 through the TocController. It then puts
' the check-info box on that slide, with the comment box 10 units below it. The work runs
' synchronously and an already completed task is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddGlobalTocSlide
    Implements ISampleDocumentOperation

    Private ReadOnly _tocController As TocController

    Public Sub New(ByVal tocController As TocController)
        _tocController = tocController
    End Sub

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher, _
                                 ByVal newPresentation As Presentation) _
                                 As Task _
                                 Implements ISampleDocumentOperation.ExecuteAsync

        _tocController.InsertGlobalTocSlide(3, True)

        ' The boxes go on whatever slide sits at index 3 after the insertion, which is the same
        ' position passed to InsertGlobalTocSlide.
        Dim tocSlide As Slide = newPresentation.Slides(3)

        Dim nextY As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(tocSlide,
                                                                            Messages.Instance.SampleDocumentPPT.TocSlideCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(tocSlide, nextY + 10)

        Return TaskExtensions2.CompletedTask
    End Function
End Class
End Namespace
