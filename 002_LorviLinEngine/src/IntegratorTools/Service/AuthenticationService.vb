' Obtains access tokens for a named resource through an MSAL-based helper. The helper is built
' once per instance with a fixed tenant, client id and token cache file. Each request turns the
' resource into a single ".default" scope.
Imports System.Threading.Tasks
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Enums

Namespace IntegratorTools.Service
Public Class AuthenticationService

    Private Property Msal As AzureAuthenticationMsal
    ''' <summary>
    ''' A resource R becomes the scope "R/.default", which asks for the permissions already granted
    ''' to that resource.
    ''' </summary>
    Private Const ResourceScopeFormat As String = "{0}/.default"

    Public Const IntegratorResource As String = "https://vendor.example/integrator-tools"

    Private Const IntegratorAzureTokenFilename As String = "IntegratorAzureToken.bin"
    Public Const AzureDevOpsResource As String = "499b84ac-1321-427f-aa17-267ca6975798"


    Private Const ClientId As String = "YOUR_CLIENT_ID"
    Private Const Tenant As String = "YOUR_TENANT_ID"

    Public Sub New()

        Msal = New AzureAuthenticationMsal(IntegratorAzureTokenFilename, Tenant, ClientId, "https://vendor.example/integrator-tools-client", Nothing, False)

    End Sub

    Public Async Function GetAuthenticationTokenAsync(resource As String) As Task(Of String)

        Dim scopes() As String = {String.Format(ResourceScopeFormat, resource)}

        ' The validator accepts any non-empty token string as usable.
        Dim token As String = Await Msal.GetMultiTenantAuthenticationTokenAsync(scopes, Function(tk) Not String.IsNullOrEmpty(tk), Nothing, TokenOptions.Token)

        Return token
    End Function

End Class
End Namespace
