' Holds the JSON shapes returned by Azure OpenAI: the response envelope with its id, model, usage
' and choices, and the role/content message pair that the chat request body also reuses.
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.AzureOpenAI.DTOs.Response
    Public Class AzureOpenAiMessage
        <JsonProperty(PropertyName:="role")>
        Public Property Role As String

        <JsonProperty(PropertyName:="content")>
        Public Property Content As String
    End Class

    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public Class AzureOpenAiResponse
        <JsonProperty(PropertyName:="id")>
        Public Property Id As String

        <JsonProperty(PropertyName:="object")>
        Public Property ObjectInfo As String

        ''' <summary>
        ''' Typed as a string, so Newtonsoft writes the numeric timestamp into it as text rather
        ''' than parsing it into a date.
        ''' </summary>
        <JsonProperty(PropertyName:="created")>
        Public Property Created As String

        <JsonProperty(PropertyName:="model")>
        Public Property Model As String

        <JsonProperty(PropertyName:="usage")>
        Public Property Usage As AzureOpenAiUsageResult

        <JsonProperty(PropertyName:="choices")>
        Public Property Choices As List(Of AzureOpenAiChoice)
    End Class

End Namespace
