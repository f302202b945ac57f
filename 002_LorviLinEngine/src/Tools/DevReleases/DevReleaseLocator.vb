Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports LorviLin.Common.AzurePipelines
Imports LorviLin.Engine.IntegratorTools.Service

Namespace Tools.DevReleases

    ''' <summary>
    ''' The development builds, read from the pipelines REST API with the integrator's Azure DevOps
    ''' token: the runs of the development pipeline that succeeded, and the setup artifact of one.
    ''' </summary>
    Public Class DevReleaseLocator
        Private Const PipelineUrl As String = "https://dev.azure.com/YOUR_ORGANIZATION/YOUR_PROJECT/_apis/pipelines/YOUR_PIPELINE_ID"
        Private Const ApiVersion As String = "api-version=7.0"
        Private Const SetupArtifactName As String = "setup"

        Public Shared Async Function ListDevelopmentReleases() As Task(Of IList(Of DevRelease))
            Dim runs = JsonConvert.DeserializeObject(Of AzurePipelineRunsDTO)(Await GetAsync($"{PipelineUrl}/runs?{ApiVersion}"))
            Return runs.Value.
                Where(Function(run) run.State = AzurePipelineState.Completed AndAlso run.Result = AzurePipelineResult.Succeeded).
                Select(Function(run) DevRelease.Create(run, run.Resources.Repositories.Self)).
                OrderByDescending(Function(release) release.ReleaseDate).
                ToList()
        End Function

        Public Shared Async Function GetArtifactDownloadUrlAsync(pipelineRunId As String) As Task(Of String)
            Dim artifact = JsonConvert.DeserializeObject(Of AzureArtifactDTO)(Await GetAsync($"{PipelineUrl}/runs/{pipelineRunId}/artifacts?artifactName={SetupArtifactName}&$expand=signedContent&{ApiVersion}"))
            Return artifact.Resource.DownloadUrl
        End Function

        Friend Shared Async Function GetAsync(url As String) As Task(Of String)
            Dim token = Await New AuthenticationService().GetAuthenticationTokenAsync(AuthenticationService.AzureDevOpsResource)
            Using client As New HttpClient()
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
                Using response = Await client.GetAsync(url)
                    response.EnsureSuccessStatusCode()
                    Return Await response.Content.ReadAsStringAsync()
                End Using
            End Using
        End Function
    End Class
End Namespace
