' Defines the JSON request bodies posted to Azure OpenAI, serialized by Newtonsoft.Json under the
' API's snake_case field names. A shared base carries the sampling settings that every request
' sends. Subclasses add either a single prompt for the completion endpoints or a message list for
' chat completion. The GPT and DaVinci prompt bodies differ only in their extra field, top_p
' versus best_of.
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.DTOs.Response

Namespace PowerPoint.AzureOpenAI.DTOs.Request
    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public MustInherit Class AzureOpenAiBodyBase
        Implements IAzureOpenAiBody
        ''' <summary>
        ''' Protected, so only the concrete body types can be instantiated.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Default response length of 200 tokens; callers can override MaxTokens on each request.
        ''' </summary>
        Private Const MaxToken As Integer = 200
        <JsonProperty(PropertyName:="max_tokens")>
        Public Property MaxTokens As Integer = MaxToken Implements IAzureOpenAiBody.MaxTokens

        ''' <summary>
        ''' With temperature 1.0 and both penalties at zero by default, requests sample normally
        ''' with no frequency or presence penalty unless a caller changes them.
        ''' </summary>
        <JsonProperty(PropertyName:="temperature")>
        Public Property Temperature As Double = 1.0 Implements IAzureOpenAiBody.Temperature

        <JsonProperty(PropertyName:="frequency_penalty")>
        Public Property FrequencePenalty As Double = 0.0

        <JsonProperty(PropertyName:="presence_penalty")>
        Public Property PresencePenalty As Double = 0.0
    End Class

    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public Class AzureOpenAiBodyGpt
        Inherits AzureOpenAiBodyBase

        Public Sub New(prompt As String)
            Me.Prompt = prompt
        End Sub

        <JsonProperty(PropertyName:="prompt")>
        Public Property Prompt As String

        ''' <summary>
        ''' Defaults to 0.5, which limits sampling to the tokens that make up the top half of the
        ''' probability mass.
        ''' </summary>
        <JsonProperty(PropertyName:="top_p")>
        Public Property TopP As Double = 0.5
    End Class

    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public Class AzureOpenAiBodyChatCompletion
        Inherits AzureOpenAiBodyBase

        ''' <summary>
        ''' Stores the caller's list reference, so items added to that list later still appear in
        ''' the serialized body.
        ''' </summary>
        Public Sub New(messages As List(Of AzureOpenAiMessage))
            Me.Messages = messages
        End Sub

        <JsonProperty(PropertyName:="messages")>
        Public Property Messages As List(Of AzureOpenAiMessage)
    End Class

    <SerializedIn("Exchanges with Azure OpenAI")>
    <Serializable>
    Public Class AzureOpenAiBodyDaVinci
        Inherits AzureOpenAiBodyBase

        Public Sub New(prompt As String)
            Me.Prompt = prompt
        End Sub

        <JsonProperty(PropertyName:="prompt")>
        Public Property Prompt As String

        ''' <summary>
        ''' A value of 1 asks the service to generate a single candidate per request.
        ''' </summary>
        <JsonProperty(PropertyName:="best_of")>
        Public Property BestOf As Integer = 1
    End Class
End Namespace
