' Provides process-wide access to one MSAL authenticator configured for the Power BI app, and
' sends token requests, sign-out and user lookup through it. The authenticator is created on first
' use from the effective Power BI settings (tenant, application id, redirect URI) with a fixed
' token file name. Because of that, all three public methods share the same stored tokens.
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Config

Namespace PowerBi.Service
    Public Class AuthenticationTokenService
        Private Const PowerBiTokenFileName = "PowerBiToken.bin3"

        Public Shared ReadOnly PowerBiScopes As String() = {
            "https://analysis.windows.net/powerbi/api/Workspace.Read.All",
            "https://analysis.windows.net/powerbi/api/Report.Read.All",
            "https://analysis.windows.net/powerbi/api/Dashboard.Read.All"
        }

        Private Shared _msalAuthenticator As AzureAuthenticationMsal

        ''' <summary>
        ''' The instance is built once and then reused, so later changes to the Power BI app
        ''' settings do not reach it during this process.
        ''' </summary>
        Private Shared ReadOnly Property MsalAuthenticator As AzureAuthenticationMsal
            Get
                If _msalAuthenticator Is Nothing Then _
                    _msalAuthenticator = New AzureAuthenticationMsal(
                                            PowerBiTokenFileName,
                                            AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PowerBiApp.Tenant,
                                            AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PowerBiApp.ApplicationId,
                                            AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PowerBiApp.RedirectUri,
                                            Nothing,
                                            False)
                Return _msalAuthenticator
            End Get
        End Property

        Public Shared Async Function GetPowerBiTokenAsync(scopes As String(), options As TokenOptions) As Task(Of String)
            ' The predicate accepts any non-null token, and the caller's scopes and options are
            ' passed straight through.
            Return Await MsalAuthenticator.GetMultiTenantAuthenticationTokenAsync(scopes, Function(tk) tk IsNot Nothing, Nothing, options)
        End Function

        Public Shared Async Function Disconnect() As Task
            ' Only the stored tokens are removed. The cached authenticator object stays, so the
            ' next token request reuses it with the same settings.
            Await MsalAuthenticator.RemoveStoredTokensAsync()
        End Function

        Public Shared Async Function GetUserDescription() As Task(Of UserDescription)
            Return Await MsalAuthenticator.GetUserDescriptionAsync()
        End Function
    End Class
End Namespace
