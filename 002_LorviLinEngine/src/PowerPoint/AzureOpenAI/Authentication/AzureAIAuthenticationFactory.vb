' Decides how requests to Azure OpenAI are authenticated. When the effective account settings name
' an Azure AI app, it returns one OAuth-backed authenticator shared by every call. Otherwise it
' builds a new API-key authenticator on each call. Text completion and image generation differ
' only in which key they pass, and that key is ignored whenever OAuth is possible.
Namespace PowerPoint.AzureOpenAI.Authentication
    Public Class AzureAIAuthenticationFactory
        Private ReadOnly _oAuthAuthentication As AzureAIOAuthAuthentication
        Private ReadOnly _userSettings As IAzureOpenAiSettings
        Private ReadOnly _warningService As LorviLin.Engine.Tools.LorviLinTheme.Windows.Information.WarningService

        Public Sub New(oAuthService As LorviLin.Common.Authentication.OAuth2Service, userSettings As IAzureOpenAiSettings,
                       warningService As LorviLin.Engine.Tools.LorviLinTheme.Windows.Information.WarningService)
            ' Created once and returned by every Build that takes the OAuth path, so all those
            ' callers share the same token service.
            _oAuthAuthentication = New AzureAIOAuthAuthentication(oAuthService)
            _userSettings = userSettings
            _warningService = warningService
        End Sub

        Public Function BuildForTextCompletion() As IAzureAIAuthentication
            ' With ChatGpt4 selected, the image-generation key is used; every other model uses the
            ' key from the injected settings.
            Dim key As String = If(LorviLin.Engine.Config.LocalSettings.UserSettings.Instance.SelectedAiModel = AiModels.ChatGpt4,
                                   LorviLin.Engine.Config.LocalSettings.UserSettings.Instance.DallEApiKey,
                                   _userSettings.AzureOpenAiApiKey)
            Return Build(key)
        End Function

        Public Function BuildForImageGeneration() As IAzureAIAuthentication
            Return Build(LorviLin.Engine.Config.LocalSettings.UserSettings.Instance.DallEApiKey)
        End Function

        Private Function Build(apiKey As String) As IAzureAIAuthentication
            If IsOAuthPossible Then
                Return _oAuthAuthentication
            Else
                Return New AzureAITokenAuthentication(apiKey, _warningService)
            End If
        End Function

        ''' <summary>
        ''' Read from the effective settings on each access. Either a non-empty tenant or a
        ''' non-empty application id is enough, so a tenant with an empty application id still
        ''' selects OAuth.
        ''' </summary>
        Public Shared ReadOnly Property IsOAuthPossible As Boolean
            Get
                Return Not String.IsNullOrEmpty(LorviLin.Engine.Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.AzureAiApp.Tenant) OrElse
                       Not String.IsNullOrEmpty(LorviLin.Engine.Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.AzureAiApp.ApplicationId)
            End Get
        End Property
    End Class
End Namespace
