' Pairs an action type name with a JSON payload string. DecodePayload parses that payload with
' Newtonsoft.Json into whatever type the caller names.
Imports Newtonsoft.Json
Namespace JstoV2.Model
    Public Class JavaScriptActionDto
        Public Property Type As String
        Public Property JsonPayload As String
        Public Sub New(type As String, payload As String)
            Me.JsonPayload = payload
            Me.Type = type
        End Sub
        Public Function DecodePayload(Of T)() As T
            Return JsonConvert.DeserializeObject(Of T)(JsonPayload)
        End Function
    End Class
End Namespace
