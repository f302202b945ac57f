' Authenticates to Azure AI, reports whether authentication succeeded along with an error message,
' and adds the authentication header to outgoing HTTP request headers.
Imports System.Net.Http.Headers

Namespace PowerPoint.AzureOpenAI.Authentication
    Public Interface IAzureAIAuthentication
        ReadOnly Property IsAuthenticated As Boolean
        Function AuthenticateAsync() As Task
        Function AddAuthenticationHeaderAsync(headers As HttpRequestHeaders) As Task
        ReadOnly Property AuthenticationErrorMessage As String
    End Interface
End Namespace
