' Holds one choice entry from an Azure OpenAI response. Newtonsoft.Json maps snake_case keys such
' as finish_reason onto these properties, and any key missing from the JSON leaves its property at
' its default.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.AzureOpenAI.DTOs.Response

    <SerializableAttribute()>
    <SerializedIn("Exchanges with Azure OpenAI", Method.NOT_SPECIFIED, "")>
    Public Class AzureOpenAiChoice
        <JsonProperty(PropertyName:="index")>
        Public Property Index As Integer

        <JsonProperty(PropertyName:="finish_reason")>
        Public Property FinishReason As String

        ''' <summary>
        ''' Typed as Object, so whatever JSON arrives here is kept untyped rather than bound to a
        ''' class.
        ''' </summary>
        <JsonProperty(PropertyName:="logprobs")>
        Public Property LogProbs As Object

        <JsonProperty(PropertyName:="text")>
        Public Property Text As String

        <JsonProperty(PropertyName:="message")>
        Public Property Message As AzureOpenAiMessage
    End Class
End Namespace
