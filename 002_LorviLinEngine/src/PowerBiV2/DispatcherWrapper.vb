Imports System.Windows.Threading

Namespace PowerBiV2
    ''' <summary>
    ''' IDispatcher on the engine's main thread dispatcher, where Office objects are used.
    ''' </summary>
    Friend Class DispatcherWrapper
        Implements IDispatcher

        Private ReadOnly _dispatcher As Dispatcher

        Public Sub New(engine As IEngine)
            _dispatcher = engine.MainThreadDispatcher
        End Sub

        Public Function InvokeAsync(Of TResult)(callback As Func(Of TResult)) As Task(Of TResult) Implements IDispatcher.InvokeAsync
            Return _dispatcher.InvokeAsync(callback).Task
        End Function

        Public Function Invoke(Of TResult)(callback As Func(Of TResult)) As TResult Implements IDispatcher.Invoke
            Return _dispatcher.Invoke(callback)
        End Function

        Public Function InvokeAsync(callback As Action) As Task Implements IDispatcher.InvokeAsync
            Return _dispatcher.InvokeAsync(callback).Task
        End Function
    End Class
End Namespace
