Namespace PowerPoint.AzureOpenAI.Controller

    ''' <summary>
    ''' Structure representing prompt metadata for Azure AI requests.
    ''' </summary>
    Public Structure PromptData

        ''' <summary>
        ''' System name of the prompt
        ''' </summary>
        Public Property PromptName As String

        ''' <summary>
        ''' The full prompt text used to instruct the AI
        ''' </summary>
        Public Property Prompt As String

        ''' <summary>
        ''' Maximum number of tokens allowed in the AI response
        ''' </summary>
        Public Property MaxToken As Integer

        ''' <summary>
        ''' Temperature parameter controlling AI response randomness
        ''' </summary>
        Public Property Temperature As Double

    End Structure

End Namespace
