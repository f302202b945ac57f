' Builds a chat-completion request body. The prompt always becomes the first message, with the
' system role, and the user request is added as a user message only when present. The url argument
' is unused here.
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.DTOs.Request
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.DTOs.Response

Namespace PowerPoint.AzureOpenAI.Controller

    Public Class AzureAiChatCompletionRequestBodyFactory
        Implements IAzureAiRequestBodyFactory

        Public Function [Get](url As String, azureAiInput As AzureAiInput) As IAzureOpenAiBody Implements IAzureAiRequestBodyFactory.Get

            Dim messageList = New List(Of AzureOpenAiMessage) From
                    {
                        New AzureOpenAiMessage With {.Role = NameOf(Role.system), .Content = azureAiInput.Prompt}
                    }

            ' A null or empty user request gives a body holding only the system message.
            If Not String.IsNullOrEmpty(azureAiInput.UserRequest) Then
                Dim text As AzureOpenAiMessage = New AzureOpenAiMessage With {.Role = NameOf(Role.user), .Content = azureAiInput.UserRequest}
                messageList.Add(text)
            End If

            Return New AzureOpenAiBodyChatCompletion(messageList)

        End Function

    End Class

End Namespace
