' Receives the token counts from the usage block of an Azure OpenAI response through
' Newtonsoft.Json key mapping.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.AzureOpenAI.DTOs.Response

    <SerializableAttribute()>
    <SerializedIn("Exchanges with Azure OpenAI", Method.NOT_SPECIFIED, "")>
    Public Class AzureOpenAiUsageResult
        <JsonProperty(PropertyName:="completion_tokens")>
        Public Property CompletionTokens As Integer

        <JsonProperty(PropertyName:="prompt_tokens")>
        Public Property PromptTokens As Integer

        ''' <summary>
        ''' Unlike the two Integer counts, this one is a String, so the number arrives as text and
        ''' must be parsed before any arithmetic.
        ''' </summary>
        <JsonProperty(PropertyName:="total_tokens")>
        Public Property TotalTokens As String
    End Class
End Namespace
