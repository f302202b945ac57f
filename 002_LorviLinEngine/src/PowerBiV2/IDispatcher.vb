' Runs callbacks through a dispatcher, either synchronously with a result or asynchronously as
' tasks.
Namespace PowerBiV2
    Public Interface IDispatcher
        Function InvokeAsync(Of TResult)(callback As Func(Of TResult)) As Task(Of TResult)
        Function Invoke(Of TResult)(callback As Func(Of TResult)) As TResult
        Function InvokeAsync(callback As Action) As Task
    End Interface
End Namespace
