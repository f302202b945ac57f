' Maps each supported AI model to the Azure OpenAI endpoint URL its requests are sent to, and
' throws for any model that has no endpoint.
Imports System.Collections.Generic
Imports LorviLin.Engine.PowerPoint

Namespace PowerPoint.AzureOpenAI
    Public Module AIModel
        Private Const Gpt35TurboUrl As String = "https://chat-endpoint.example/openai/deployments/ITChatbot/completions?api-version=2022-12-01"
        ''' <summary>
        ''' Public for callers that need the chat-completions endpoint; Url never returns this
        ''' value.
        ''' </summary>
        Public Const Gpt35TurboChatCompletionUrl As String = "https://chat-endpoint.example/openai/deployments/ITChatbot/chat/completions?api-version=2023-05-15"
        Public Const TextDaVinci003Url As String = "https://chat-endpoint.example/openai/deployments/SlideSummariser/completions?api-version=2022-12-01"
        Public Const Gpt4Url As String = "https://image-endpoint.example/openai/deployments/gpt432k/chat/completions?api-version=2023-07-01-preview"

        ''' <summary>
        ''' ChatGpt35Turbo gets the plain completions URL rather than the chat-completions one, and
        ''' ChatGpt4 gets the deployment on the second host. Any other enum value raises
        ''' KeyNotFoundException instead of falling back to a default.
        ''' </summary>
        Public Function Url(model As AiModels) As String
            Select Case model
                Case AiModels.ChatGpt35Turbo
                    Return Gpt35TurboUrl
                Case AiModels.DaVinci003
                    Return TextDaVinci003Url
                Case AiModels.ChatGpt4
                    Return Gpt4Url
                Case Else
                    Throw New KeyNotFoundException($"Unknow model {model}.")
            End Select
        End Function
    End Module
End Namespace
