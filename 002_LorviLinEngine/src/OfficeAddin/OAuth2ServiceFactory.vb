' Builds an OAuth2 service for Azure AI sign-in through the Microsoft identity platform, using the
' tenant and application ID from the effective settings. The service is created lazily, so no
' endpoints or PKCE helper exist until AI is first read. The factory disposes the service when the
' factory itself is disposed.
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.BITS
Imports LorviLin.Engine.Config.AccountSettings

Namespace OfficeAddin
    Public NotInheritable Class OAuth2ServiceFactory
        Implements IDisposable

        Private ReadOnly _settings As EffectiveSettings.IEffectiveSettings
        Private ReadOnly _ai As Lazy(Of OAuth2Service)

        Private _disposed As Boolean

        Sub New(settings As EffectiveSettings.IEffectiveSettings)
            ' The lambda reads the _settings field rather than the constructor argument. This
            ' works only because Lazy runs it on first access, after the constructor has assigned
            ' the field.
            _ai = New Lazy(Of OAuth2Service)(Function()
                                                 Return BuildAIService(_settings)
                                             End Function)
            _settings = settings
        End Sub

        Public ReadOnly Property AI As OAuth2Service
            Get
                Return _ai.Value
            End Get
        End Property

        Private Shared Function BuildAIService(settings As EffectiveSettings.IEffectiveSettings) As OAuth2Service

            Dim tenant As String = settings.AzureAiApp.Tenant
            Dim clientId As String = settings.AzureAiApp.ApplicationId
            ' The tenant goes into the path of both endpoints; for example, tenant "common" gives
            ' login.microsoftonline.com/common/oauth2/v2.0/authorize.
            Dim authEndpoint As New Uri($"https://login.microsoftonline.com/{tenant}/oauth2/v2.0/authorize")
            Dim redirectUri As New Uri($"https://lorvilin.net/oauth/callback")
            Dim tokenEndpoint As New Uri($"https://login.microsoftonline.com/{tenant}/oauth2/v2.0/token")
            Dim pkce As New PKCEHelper()

            ' The .default scope asks for all permissions statically configured for the app on the
            ' Cognitive Services resource.
            Dim scopes As String() = {"https://cognitiveservices.azure.com/.default"}
            Return New OAuth2Service(authEndpoint, clientId, redirectUri, tokenEndpoint, pkce, scopes)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            ' The service is disposed only if it was built, because reading Value would otherwise
            ' create one just to dispose it. The flag makes repeated Dispose calls do nothing.
            If _ai.IsValueCreated Then _ai.Value.Dispose()
            _disposed = True
        End Sub
    End Class
End Namespace
