Imports System.Collections.Concurrent
Imports System.Threading

Namespace PowerBi.Controller
''' <summary>
''' Runs queued items one at a time, in the order they were added, through one handler: an
''' ExecuteAll started while another runs waits for it, then runs what is left.
''' </summary>
Public Class SequentialExecuter(Of T)
    Private ReadOnly _handler As Func(Of T, Task)
    Private ReadOnly _queue As New ConcurrentQueue(Of T)()
    Private ReadOnly _running As New SemaphoreSlim(1, 1)

    Public Sub New(handler As Func(Of T, Task))
        _handler = handler
    End Sub

    Public Sub AddAction(item As T)
        _queue.Enqueue(item)
    End Sub

    Public Async Function ExecuteAll() As Task
        Await _running.WaitAsync()
        Try
            Dim item As T
            While _queue.TryDequeue(item)
                Await _handler(item)
            End While
        Finally
            _running.Release()
        End Try
    End Function
End Class
End Namespace
