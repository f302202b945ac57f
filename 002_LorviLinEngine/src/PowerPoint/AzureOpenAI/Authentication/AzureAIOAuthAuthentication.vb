' Authenticates Azure OpenAI requests through an OAuth2 token service and holds no token itself.
' Validity is read from the service's token state, authenticating refreshes the token, and headers
' are filled by the shared OAuth2 header helper from that same service.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks
Imports LorviLin.Common.Authentication

Namespace PowerPoint.AzureOpenAI.Authentication
    Public Class AzureAIOAuthAuthentication
        Implements IAzureAIAuthentication

        Private ReadOnly _oAuthService As OAuth2Service

        Public Sub New(oAuthService As OAuth2Service)
            _oAuthService = oAuthService
        End Sub

        Public ReadOnly Property IsAuthenticated As Boolean Implements IAzureAIAuthentication.IsAuthenticated
            Get
                Return _oAuthService.IsTokenValid
            End Get
        End Property

        ''' <summary>
        ''' The auto-property initializer runs once per instance, so the message is fixed in
        ''' whatever language was active when the authenticator was created.
        ''' </summary>
        Public ReadOnly Property AuthenticationErrorMessage As String = LorviLin.Common.Language.Messages.PowerPoint.AiPane.UnauthorizedOAuthGrantError _
            Implements IAzureAIAuthentication.AuthenticationErrorMessage

        ''' <summary>
        ''' Only asks the service to refresh. Unlike the API-key variant, it shows no warning of its
        ''' own when authentication does not succeed.
        ''' </summary>
        Public Async Function AuthenticateAsync() As Task Implements IAzureAIAuthentication.AuthenticateAsync
            Await _oAuthService.RefreshTokenAsync()
        End Function

        Public Async Function AddAuthenticationHeaderAsync(headers As HttpRequestHeaders) As Task Implements IAzureAIAuthentication.AddAuthenticationHeaderAsync
            Await OAuth2HeaderHelper.AddAuthenticationHeaderAsync(headers, _oAuthService)
        End Function
    End Class
End Namespace
