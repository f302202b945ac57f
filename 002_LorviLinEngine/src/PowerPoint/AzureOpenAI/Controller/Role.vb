Namespace PowerPoint.AzureOpenAI.Controller
    ''' <summary>
    ''' Who speaks in a chat completion message; the service reads the lower-case names.
    ''' </summary>
    Public Enum Role
        system
        user
    End Enum
End Namespace
