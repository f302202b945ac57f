' Decorates an agenda operation so that it runs through the given UI dispatcher instead of
' directly on the calling thread. The same dispatcher and status display are passed along, and the
' label comes from the wrapped operation.
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TOCV3.Refresh.Decorators
    Public Class Dispatched
        Implements IAgendaOperation

        Private ReadOnly _wrappedOperation As IAgendaOperation

        Public Sub New(wrappedOperation As IAgendaOperation)
            _wrappedOperation = wrappedOperation
        End Sub

        Public ReadOnly Property Label As String Implements IAgendaOperation.Label
            Get
                Return _wrappedOperation.Label
            End Get
        End Property

        Public Sub Execute(uiDispatcher As IThreadDispatcher, Optional statusDisplay As IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
            ' The wrapped Execute receives the same dispatcher, so any dispatching it does itself
            ' goes through the same channel.
            uiDispatcher.Dispatch(Sub() _wrappedOperation.Execute(uiDispatcher, statusDisplay))
        End Sub
    End Class
End Namespace
