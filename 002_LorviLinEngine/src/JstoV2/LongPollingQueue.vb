' Queue in which payloads wait until a caller asks for one, and waiting callers receive the next
' payload as soon as it is sent. Only the one most recent waiter is tracked.
Namespace JstoV2
Public Class LongPollingQueue(Of TT)
    Private ReadOnly _pendingPayloads As Queue(Of TT) = New Queue(Of TT)()
    Private _pendingTcs As TaskCompletionSource(Of TT)

    Public Sub SendPayload(payload As TT)
        Me._pendingPayloads.Enqueue(payload)
        Me.Flush()
    End Sub

    ''' <summary>
    ''' Completes the pending waiter only when both a waiter and a payload exist, delivering
    ''' payloads in the order they were sent.
    ''' </summary>
    Private Sub Flush()
        If Me._pendingTcs Is Nothing Then
            Return
        End If

        If Me._pendingPayloads.Count < 1 Then
            Return
        End If

        Me._pendingTcs.SetResult(Me._pendingPayloads.Dequeue())
        ' The waiter is cleared so each wait receives exactly one payload.
        Me._pendingTcs = Nothing
    End Sub

    Public Async Function WaitForPayloadAsync() As Task(Of TT)
        Me._pendingTcs = New TaskCompletionSource(Of TT)
        Me.Flush()
        Return Await Me._pendingTcs.Task
    End Function
End Class
End Namespace
