' Authenticates Azure OpenAI requests with a static key sent in the api-key header. Holding a
' non-empty key counts as being authenticated; no request is made to verify it. When the key is
' missing, authenticating shows a warning window with the localized API-key error instead of
' throwing.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information

Namespace PowerPoint.AzureOpenAI.Authentication
    Public Class AzureAITokenAuthentication
        Implements IAzureAIAuthentication

        Private ReadOnly _key As String
        Private ReadOnly _warningService As WarningService

        Public Sub New(key As String, warningService As WarningService)
            _key = key
            _warningService = warningService
        End Sub

        Public ReadOnly Property IsAuthenticated As Boolean Implements IAzureAIAuthentication.IsAuthenticated
            Get
                Return Not String.IsNullOrEmpty(_key)
            End Get
        End Property

        ''' <summary>
        ''' Runs synchronously despite the Task signature. It shows the warning on every call while
        ''' the key is empty and returns an already completed task whose Boolean result mirrors
        ''' IsAuthenticated.
        ''' </summary>
        Public Function AuthenticateAsync() As Task Implements IAzureAIAuthentication.AuthenticateAsync
            If Not IsAuthenticated Then
                _warningService.DisplayWarningWindow(AuthenticationErrorMessage, Messages.Common2.AuthenticationError)
            End If

            Return Task.FromResult(IsAuthenticated)
        End Function

        Public ReadOnly Property AuthenticationErrorMessage As String = Messages.PowerPoint.AiPane.UnauthorizeApiKeyError _
            Implements IAzureAIAuthentication.AuthenticationErrorMessage

        Public Async Function AddAuthenticationHeaderAsync(headers As HttpRequestHeaders) As Task Implements IAzureAIAuthentication.AddAuthenticationHeaderAsync
            ' Adds the key as it is, without checking IsAuthenticated first.
            headers.Add("api-key", _key)
            Await TaskExtensions2.CompletedTask
        End Function
    End Class
End Namespace
