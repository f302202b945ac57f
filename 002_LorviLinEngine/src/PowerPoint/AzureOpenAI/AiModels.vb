' Lists the AI models that can be selected.
Namespace PowerPoint.AzureOpenAI
    Public Enum AiModels
        DaVinci003
        ChatGpt35Turbo
        ChatGpt4
    End Enum
End Namespace
