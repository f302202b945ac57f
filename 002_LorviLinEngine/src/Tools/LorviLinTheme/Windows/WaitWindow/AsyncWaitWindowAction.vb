' Binds an invoker to its status display and dispatcher in a parameterless task factory;
' InvokeAsync runs that factory on a pool thread via Task.Run, and awaiting it rethrows any
' failure to the caller.
Imports LorviLin.Engine.Tools.Async

Namespace Tools.LorviLinTheme.Windows.WaitWindow
Public Class AsyncWaitWindowAction

    Private ReadOnly _asyncActionInvoker As Func(Of Task)

    Public Sub New(asyncActionWithParameterInvoker As AsyncActionWithParameterInvoker, statusDisplay As IStatusDisplay, mainThreadDispatcher As IThreadDispatcher)
        _asyncActionInvoker = Function() asyncActionWithParameterInvoker.Invoke(statusDisplay, mainThreadDispatcher)
    End Sub

    Public Async Function InvokeAsync() As Task
        Await Task.Run(_asyncActionInvoker)
    End Function

End Class
End Namespace
