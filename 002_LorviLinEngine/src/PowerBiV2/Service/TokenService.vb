' Supplies Power BI access tokens by delegating to an MSAL authenticator that is created on first
' use and keeps its tokens in a local cache file. Every GetTokenAsync overload ends up in the one
' that takes scopes, options and a window handle. Request objects are unpacked first. When no
' handle is given, the engine's main window is used, but only if the Ui flag is set. Failures are
' logged and then rethrown. HandleDisconnect clears the stored tokens before raising Disconnected,
' and GetUserDescription reads the user from the same authenticator.
Imports TokenRequestParams = LorviLin.Engine.PowerBi.Model.TokenRequestParams
Imports LorviLin.Common
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface

Namespace PowerBiV2.Service
    Public Class TokenService : Implements ITokenService
        Private Const PowerBiTokenFileName = "PowerBiToken.bin3"

        Private Const PowerBiApi = "https://analysis.windows.net/powerbi"
        ''' <summary>
        ''' Each scope is built on the shared resource base, giving three read-only permissions for
        ''' workspaces, reports and dashboards.
        ''' </summary>
        Public Shared ReadOnly PowerBiScopes() As String = {$"{PowerBiApi}/api/Workspace.Read.All", $"{PowerBiApi}/api/Report.Read.All", $"{PowerBiApi}/api/Dashboard.Read.All"}

        Private _msalAuthenticator As AzureAuthenticationMsal

        Private ReadOnly _engine As IEngine

        ''' <summary>
        ''' Built on first access rather than in the constructor, so the app settings are read only
        ''' when a token or user operation first needs them.
        ''' </summary>
        Private ReadOnly Property MsalAuthenticator As AzureAuthenticationMsal
            Get
                If _msalAuthenticator Is Nothing Then
                    ' Settings are read only once, so changes to the PowerBiApp settings after
                    ' this point do not reach the cached authenticator.
                    _msalAuthenticator = New AzureAuthenticationMsal(PowerBiTokenFileName, EffectiveSettings.Instance.PowerBiApp.Tenant, EffectiveSettings.Instance.PowerBiApp.ApplicationId, EffectiveSettings.Instance.PowerBiApp.RedirectUri, Nothing, False)
                End If
                Return _msalAuthenticator
            End Get
        End Property

        Public Sub New(engine As IEngine)
            _engine = engine
        End Sub

        Public Event Disconnected As ITokenService.DisconnectedEventHandler Implements ITokenService.Disconnected

        Public Async Function GetTokenAsync(tokenRequest As TokenRequestParams) As Task(Of String) Implements ITokenService.GetTokenAsync
            Return Await GetTokenAsync(tokenRequest.Scopes, tokenRequest.Options)
        End Function

        Public Async Function GetTokenAsync(tokenRequest As TokenRequestParams, wpfWindow As IntPtr) As Task(Of String) Implements ITokenService.GetTokenAsync
            Return Await GetTokenAsync(tokenRequest.Scopes, tokenRequest.Options, wpfWindow)
        End Function

        Public Async Function GetTokenAsync(scopes() As String, options As TokenOptions) As Task(Of String) Implements ITokenService.GetTokenAsync
            Dim useUi = options.HasFlag(TokenOptions.Ui)
            ' Without the Ui flag the handle is Nothing, which for IntPtr means IntPtr.Zero, so no
            ' parent window is passed on.
            Dim wpfWindow = If(useUi, New IntPtr(_engine.GetMainWindowHandle()), Nothing)
            Return Await GetTokenAsync(scopes, options, wpfWindow)
        End Function

        Public Async Function GetTokenAsync(scopes() As String, options As TokenOptions, wpfWindow As IntPtr) As Task(Of String) Implements ITokenService.GetTokenAsync
            Try
                ' The validator accepts any non-null token.
                Dim token = Await MsalAuthenticator.GetMultiTenantAuthenticationTokenAsync(scopes, Function(tk) tk IsNot Nothing, wpfWindow, options)
                ' This exception is caught by the general Catch below, so it is logged as a token
                ' request failure before being rethrown.
                If token Is Nothing Then Throw New Exception("Unable to retrieve a valid Power BI token")
                Return token
            Catch ex As AuthenticationException
                Log.Error("Couldn't authenticate", ex)
                Throw
            Catch ex As Exception
                Log.Error("Exception during token request", ex)
                Throw
            End Try
        End Function

        Public Async Function HandleDisconnect() As Task Implements ITokenService.HandleDisconnect
            Try
                Await MsalAuthenticator.RemoveStoredTokensAsync()
                ' This runs only after the stored tokens are removed, so handlers see the cleared
                ' state, and a failed removal skips the event.
                RaiseEvent Disconnected()
            Catch ex As Exception
                Log.Error("Could not disconnect", ex)
                Throw
            End Try
        End Function

        Public Async Function GetUserDescription() As Task(Of Object) Implements ITokenService.GetUserDescription
            Try
                Dim userDescription = Await MsalAuthenticator.GetUserDescriptionAsync()
                Return userDescription
            Catch ex As Exception
                Log.Error("Could not get user description", ex)
                Throw
            End Try
        End Function
    End Class
End Namespace
