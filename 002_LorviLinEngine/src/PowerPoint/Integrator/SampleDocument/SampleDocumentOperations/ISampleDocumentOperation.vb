' Declares an asynchronous operation on a new presentation that receives an IThreadDispatcher and
' returns a Task for the caller to await.
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Interface ISampleDocumentOperation
    Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Task
End Interface
End Namespace
