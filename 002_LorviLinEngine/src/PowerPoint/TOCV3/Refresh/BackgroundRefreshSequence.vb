' Runs a list of agenda operations in list order, synchronously inside Execute, with no progress
' display.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.TOCV3.Refresh

    Public Class BackgroundRefreshSequence
        Implements IRefreshSequence

        Private ReadOnly Property Steps As IList(Of IAgendaOperation)

        Public Sub New(steps As IList(Of IAgendaOperation))
            Me.Steps = steps
        End Sub


        Public Sub Execute() Implements IRefreshSequence.Execute

            Dim dispatcher = New ThreadDispatcher(Engine.PowerPoint.MainThreadDispatcher)

            Steps.ForEach(
                Sub(s)
                    ' Nothing is passed as the status display, so operations run this way must
                    ' cope without one; the dispatcher gives them access to the main thread.
                    s.Execute(dispatcher, Nothing)
                End Sub
            )

        End Sub
    End Class
End Namespace
