' Runs the supplied asynchronous delegate on the thread pool and raises ActionFinished once its
' task completes.
Imports System.Threading.Tasks

Namespace Tools.LorviLinTheme.Windows.EmptyWaitWindow
    Public Class EmptyWaitWindowViewModel
        Private ReadOnly _action As Func(Of Task)

        Public Event ActionFinished()

        Public Sub New(action As Func(Of Task))
            _action = action
        End Sub

        Public Async Function InvokeAction() As Task
            Await Task.Run(_action)
            ' Reached only if the awaited task completes without faulting, because an exception
            ' from Await skips the event.
            RaiseEvent ActionFinished()
        End Function
    End Class
End Namespace
