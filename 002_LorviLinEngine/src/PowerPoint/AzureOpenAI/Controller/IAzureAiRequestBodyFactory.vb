' Builds a request body for a URL and an AI input.
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.DTOs.Request

Namespace PowerPoint.AzureOpenAI.Controller
    Public Interface IAzureAiRequestBodyFactory
        Function [Get](url As String, azureAiInput As AzureAiInput) As IAzureOpenAiBody
    End Interface
End Namespace
