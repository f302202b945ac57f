' Stores the API key, the chosen model and the selection-input flag.
Namespace PowerPoint.AzureOpenAI
    Public Interface IAzureOpenAiSettings
        Property AzureOpenAiApiKey As String
        Property SelectedAiModel As AiModels
        Property GetInputFromSelectionEnabled As Boolean
    End Interface
End Namespace
