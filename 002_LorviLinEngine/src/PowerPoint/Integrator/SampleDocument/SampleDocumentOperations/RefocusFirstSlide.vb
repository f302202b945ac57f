' Selects the first slide of the presentation and returns an already completed task. Slides(1)
' needs at least one slide to exist.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class RefocusFirstSlide
    Implements ISampleDocumentOperation

    Public Function ExecuteAsync(ByVal dispatcher As IThreadDispatcher, _
                                 ByVal newPresentation As Presentation) As Task _
                                 Implements ISampleDocumentOperation.ExecuteAsync
        newPresentation.Slides(1).Select()
        Return TaskExtensions2.CompletedTask
    End Function
End Class
End Namespace
