' Builds a plain-completion request body by joining the prompt and user request into one text,
' then picks the body type from the target URL.
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.DTOs.Request

Namespace PowerPoint.AzureOpenAI.Controller

    Public Class AzureAiCompletionRequestBodyFactory
        Implements IAzureAiRequestBodyFactory

        Public Function [Get](url As String, azureAiInput As AzureAiInput) As IAzureOpenAiBody Implements IAzureAiRequestBodyFactory.Get
            Dim text As String = azureAiInput.Prompt + "\n\n" + azureAiInput.UserRequest + "\n\n"

            ' The URL is matched case-insensitively against the ChatGpt35Turbo and ChatGpt4 URLs;
            ' any other URL gets the DaVinci body.
            If url.Equals(AIModel.Url(AiModels.ChatGpt35Turbo), StringComparison.InvariantCultureIgnoreCase) OrElse url.Equals(AIModel.Url(AiModels.ChatGpt4),
                    StringComparison.InvariantCultureIgnoreCase) Then
                Return New AzureOpenAiBodyGpt(text)
            End If
            Return New AzureOpenAiBodyDaVinci(text)

        End Function

    End Class

End Namespace
