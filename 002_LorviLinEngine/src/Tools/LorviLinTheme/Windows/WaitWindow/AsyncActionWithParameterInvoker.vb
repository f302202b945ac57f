' Signature of an async action that takes an IStatusDisplay and a thread dispatcher and returns a
' Task.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.LorviLinTheme.Windows.WaitWindow
Public Delegate Function AsyncActionWithParameterInvoker(status As IStatusDisplay, threadDispatcher As LorviLin.Engine.Tools.Async.IThreadDispatcher) As Task
End Namespace
