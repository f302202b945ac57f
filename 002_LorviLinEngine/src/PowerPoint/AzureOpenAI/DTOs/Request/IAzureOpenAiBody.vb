' Request body settings that every body exposes: the token limit and the temperature.
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Controller

Namespace PowerPoint.AzureOpenAI.DTOs.Request
    Public Interface IAzureOpenAiBody
        Property MaxTokens As Integer
        Property Temperature As Double
    End Interface
End Namespace
