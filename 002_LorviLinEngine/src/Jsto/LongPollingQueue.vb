Namespace Jsto
''' <summary>
''' The page's long poll for update results: UseAction holds a waiting action until the next
''' payload, the oldest first, and resolves it with that payload.
''' </summary>
Public Class LongPollingQueue(Of TT)
    Inherits JstoV2.LongPollingQueue(Of TT)

    Public Sub UseAction(action As JavaScriptAction)
        WaitForPayloadAsync().ContinueWith(Sub(payload) action.Resolve(payload.Result), TaskContinuationOptions.OnlyOnRanToCompletion)
    End Sub
End Class
End Namespace
