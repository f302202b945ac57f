Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json.Linq
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports Report = LorviLin.Engine.PowerBi.Model.Report
Imports Workspace = LorviLin.Engine.PowerBi.Model.Workspace

Namespace PowerBiV2.Service
    ''' <summary>
    ''' Reads the signed-in user's workspaces and reports from the Power BI REST API
    ''' (EndPoints.PowerBiRestApi), with the user's token.
    ''' </summary>
    Friend Class PowerBiRestService
        Implements IPowerBiRestService

        Private ReadOnly _getToken As Func(Of Task(Of String))

        Public Sub New(tokens As ITokenService)
            Me.New(Function() tokens.GetTokenAsync(TokenService.PowerBiScopes, TokenOptions.TryCacheOrThrow))
        End Sub

        Friend Sub New(getToken As Func(Of Task(Of String)))
            _getToken = getToken
        End Sub

        Public Function GetWorkspacesAsync() As Task(Of List(Of Workspace)) Implements IPowerBiRestService.GetWorkspacesAsync
            Return GetListAsync(Of Workspace)("groups")
        End Function

        ''' <summary>
        ''' The reports of the user's own workspace and those shared with the user.
        ''' </summary>
        Public Function GetUserReportsAsync() As Task(Of List(Of Report)) Implements IPowerBiRestService.GetUserReportsAsync
            Return GetListAsync(Of Report)("reports")
        End Function

        Public Function GetWorkspaceReportsAsync(workspaceId As String) As Task(Of List(Of Report)) Implements IPowerBiRestService.GetWorkspaceReportsAsync
            Return GetListAsync(Of Report)($"groups/{Uri.EscapeDataString(workspaceId)}/reports")
        End Function

        ''' <summary>
        ''' The API answers a list as {"value": [...]}.
        ''' </summary>
        Private Async Function GetListAsync(Of T)(path As String) As Task(Of List(Of T))
            Dim token = Await _getToken()
            Using client As New HttpClient(HttpClientWrapper.GetClientHandler())
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
                Dim json = Await client.GetStringAsync($"{EndPoints.PowerBiRestApi}/v1.0/myorg/{path}")
                Return JObject.Parse(json)("value").ToObject(Of List(Of T))()
            End Using
        End Function
    End Class
End Namespace
