' Holds an Azure AI application's directory registration (tenant, application id, redirect URI)
' plus its service endpoint.
Imports LorviLin.Common.Authentication

Namespace Config.Settings
    Public Class AzureAIAppConfig
        Inherits ActiveDirectoryAppConfigDto

        Public Property Endpoint As String

        ''' <summary>
        ''' The first three values go to the base configuration. Only the endpoint is stored here.
        ''' </summary>
        Public Sub New(tenant As String, applicationId As String, redirecUri As String, endpoint As String)
            MyBase.New(tenant, applicationId, redirecUri)
            Me.Endpoint = endpoint
        End Sub
    End Class
End Namespace
