Imports System.Threading.Tasks
Imports System.Windows.Threading

Namespace Tools.Async
    ''' <summary>
    ''' Runs delegates on the thread of a WPF dispatcher (the Office main thread for the engine's),
    ''' waiting for them (at Send priority, through the overloads Mono's WindowsBase has too). A call
    ''' made on that thread runs at once.
    ''' </summary>
    Public Class ThreadDispatcher
        Implements IThreadDispatcher

        Private ReadOnly _dispatcher As Dispatcher

        Public Sub New(dispatcher As Dispatcher)
            _dispatcher = dispatcher
        End Sub

        Public Sub Dispatch(action As Action) Implements IThreadDispatcher.Dispatch
            If _dispatcher.CheckAccess() Then
                action()
            Else
                _dispatcher.Invoke(DispatcherPriority.Send, action)
            End If
        End Sub

        Public Function Dispatch(Of T)(func As Func(Of T)) As T Implements IThreadDispatcher.Dispatch
            If _dispatcher.CheckAccess() Then Return func()
            Return DirectCast(_dispatcher.Invoke(DispatcherPriority.Send, func), T)
        End Function

        Public Function DispatchAsync(asyncAction As Func(Of Task)) As Task Implements IThreadDispatcher.DispatchAsync
            If _dispatcher.CheckAccess() Then Return asyncAction()
            Return _dispatcher.InvokeAsync(asyncAction).Task.Unwrap()
        End Function

        Public Function DispatchAsync(Of T)(asyncFunc As Func(Of Task(Of T))) As Task(Of T) Implements IThreadDispatcher.DispatchAsync
            If _dispatcher.CheckAccess() Then Return asyncFunc()
            Return _dispatcher.InvokeAsync(asyncFunc).Task.Unwrap()
        End Function
    End Class
End Namespace
