Imports System.Threading.Tasks

Namespace Tools
    ''' <summary>
    ''' Starts its factory once, on the first read of Value, and hands every caller the same task.
    ''' A failure is cached like a result: the faulted task is handed on and the factory is not rerun.
    ''' </summary>
    Public Class AsyncLazyWithExceptionCaching(Of T)
        Private ReadOnly _lazy As Lazy(Of Task(Of T))

        Private Sub New(factory As Func(Of Task(Of T)))
            _lazy = New Lazy(Of Task(Of T))(factory)
        End Sub

        ''' <summary>
        ''' The factory runs on the thread pool, so the caller's thread is never held by its start.
        ''' </summary>
        Public Shared Function OnThreadPool(factory As Func(Of Task(Of T))) As AsyncLazyWithExceptionCaching(Of T)
            Return New AsyncLazyWithExceptionCaching(Of T)(Function() Task.Run(factory))
        End Function

        Public ReadOnly Property Value As Task(Of T)
            Get
                Return _lazy.Value
            End Get
        End Property
    End Class
End Namespace
