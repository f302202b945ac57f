' Builds Azure OpenAI request bodies by choosing, from the endpoint text, a chat-completion or
' plain-completion body factory plus a matching reader for the reply text, then stamping the
' configured token limit and temperature onto each body the inner factory returns.
Namespace PowerPoint.AzureOpenAI.Abbreviations

    Public Class RequestBodyFactory
        Implements Controller.IAzureAiRequestBodyFactory

        Private Property Temperature As Double

        Private Property MaxTokens As Integer

        Public ReadOnly ResponseHandler As Func(Of DTOs.Response.AzureOpenAiResponse, String)
        Private ReadOnly _requestBodyFactory As Controller.IAzureAiRequestBodyFactory

        Public Sub New(endpoint As String, temperature As Double, maxTokens As Integer)
            Me.Temperature = temperature
            Me.MaxTokens = maxTokens

            ' The endpoint must not be Nothing; any endpoint without "/chat/completions", such as
            ' one ending in "/completions", gets the plain-completion pair.
            If endpoint.Contains("/chat/completions") Then
                Me._requestBodyFactory = New Controller.AzureAiChatCompletionRequestBodyFactory
                Me.ResponseHandler = AddressOf ChatCompletionResponseHandler
            Else
                Me._requestBodyFactory = New Controller.AzureAiCompletionRequestBodyFactory
                Me.ResponseHandler = AddressOf CompletionResponseHandler
            End If
        End Sub

        Public Function [Get](url As String, azureAiInput As Controller.AzureAiInput) As DTOs.Request.IAzureOpenAiBody Implements Controller.IAzureAiRequestBodyFactory.Get
            Dim body As DTOs.Request.IAzureOpenAiBody = Me._requestBodyFactory.Get(url, azureAiInput)
            ' Set after the inner factory runs, so these values replace any it assigned.
            body.MaxTokens = Me.MaxTokens
            body.Temperature = Me.Temperature

            Return body
        End Function

        Public Shared Function ValidEndpoint(url As String) As Boolean
            ' Both endpoint kinds pass, since "/chat/completions" also contains "/completions".
            Return Not String.IsNullOrEmpty(url) AndAlso url.Contains("/completions")
        End Function

        Private Shared Function ChatCompletionResponseHandler(response As DTOs.Response.AzureOpenAiResponse) As String
            ' Only the first choice is read, with surrounding whitespace trimmed.
            Return response.Choices(0).Message.Content.Trim
        End Function

        Private Shared Function CompletionResponseHandler(response As DTOs.Response.AzureOpenAiResponse) As String
            Return response.Choices(0).Text.Trim
        End Function

    End Class

End Namespace
