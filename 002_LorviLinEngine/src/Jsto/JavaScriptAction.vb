' Represents one action request from JavaScript, made of a type and a JSON payload, whose outcome
' is exposed through the Done task.
Imports Newtonsoft.Json

Namespace Jsto

    Public Class JavaScriptAction
        Inherits JavaScriptActionDto

        Private ReadOnly _actionCompletionSource As TaskCompletionSource(Of Object) = New TaskCompletionSource(Of Object)()

        Public ReadOnly Property Done As Task(Of Object)
            Get
                Return _actionCompletionSource.Task
            End Get
        End Property

        Public Sub New(type As String, payload As String)
            Me.Payload = payload
            Me.Type = type
        End Sub

        ''' <summary>
        ''' Deserializes Payload with Json.NET into T.
        ''' </summary>
        Public Function DecodePayload(Of T)() As T
            Return JsonConvert.DeserializeObject(Of T)(Payload)
        End Function

        ''' <summary>
        ''' Resolve and Reject complete the same TaskCompletionSource, so only one of them may be
        ''' called, once; a second call throws InvalidOperationException.
        ''' </summary>
        Public Sub Resolve(Optional value As Object = Nothing)
            _actionCompletionSource.SetResult(value)
        End Sub

        Public Sub Reject(ex As Exception, Optional metadata As Object = Nothing)
            _actionCompletionSource.SetException(New QueryException(ex, metadata))
        End Sub
    End Class
End Namespace
