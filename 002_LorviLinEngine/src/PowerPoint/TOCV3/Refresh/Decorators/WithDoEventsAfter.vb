' Decorates an agenda operation so that it runs on the calling thread and is then followed by a
' dispatched call asking the agenda controller to process pending events. The label comes from the
' wrapped operation.
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TOCV3.Refresh.Decorators
    Public Class WithDoEventsAfter
        Implements IAgendaOperation

        Private ReadOnly _wrappedOperation As IAgendaOperation
        Private ReadOnly _tocController As TocController

        Public Sub New(wrappedOperation As IAgendaOperation,
                       tocController As TocController)
            _wrappedOperation = wrappedOperation
            _tocController = tocController
        End Sub

        Public ReadOnly Property Label As String Implements IAgendaOperation.Label
            Get
                Return _wrappedOperation.Label
            End Get
        End Property

        Public Sub Execute(uiDispatcher As IThreadDispatcher, Optional statusDisplay As IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
            _wrappedOperation.Execute(uiDispatcher, statusDisplay)
            ' Queued only after the wrapped Execute returns; if that call throws, this line is
            ' never reached.
            uiDispatcher.Dispatch(Sub() _tocController.DoEvents())
        End Sub
    End Class
End Namespace
