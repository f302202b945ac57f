' Runs actions on thread-pool tasks without waiting for them, or synchronously on a dispatcher
' captured at construction, which the public constructor takes from the engine's main-thread
' dispatcher.
Imports System.Threading
Imports System.Windows.Threading
Imports LorviLin.Common

Namespace Tools.Async
Public Class AsyncHelper
    Implements IAsyncHelper

    Private ReadOnly _dispatcher As Dispatcher

    Public Sub New()
        Me.New(Engine.Instance.MainThreadDispatcher)
    End Sub

    Private Sub New(dispatcher As Dispatcher)
        _dispatcher = dispatcher
    End Sub

    Public Sub RunAsync(action As Action) _
        Implements IAsyncHelper.RunAsync
        Task.Run(action)
    End Sub

    Public Sub RunAsync(action As Action, cancellationToken As CancellationToken) _
        Implements IAsyncHelper.RunAsync
        Task.Run(action, cancellationToken)
    End Sub

    Public Sub DispatchToMainThread(action As Action) _
        Implements IAsyncHelper.DispatchToMainThread
        ' Invoke blocks the caller until the action has finished on the dispatcher's thread.
        _dispatcher.Invoke(action)
    End Sub

End Class
End Namespace
