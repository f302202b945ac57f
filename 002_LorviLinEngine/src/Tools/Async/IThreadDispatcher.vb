' Runs actions and functions through a dispatcher, either synchronously or as tasks. The generic
' overloads return the function's result of type T.
Namespace Tools.Async
Public Interface IThreadDispatcher
    Sub Dispatch(ByVal action As Action)
    Function Dispatch(Of T)(ByVal func As Func(Of T)) As T
    Function DispatchAsync(asyncAction As Func(Of Threading.Tasks.Task)) As Threading.Tasks.Task
    Function DispatchAsync(Of T)(asyncFunc As Func(Of Threading.Tasks.Task(Of T))) As Threading.Tasks.Task(Of T)
End Interface
End Namespace
