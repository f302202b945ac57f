Imports System.Net
Imports System.Text
Imports System.Threading
Imports LorviLin.Common.Config
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Service
Imports Xunit

Namespace PowerBi
    ''' <summary>
    ''' Before a visual is captured again, its report's workspace and current embed address are read
    ''' from the Power BI service: here a server on this machine, which EndPoints' Local target
    ''' points the service's calls at.
    ''' </summary>
    <Collection("Local endpoint")>
    Public Class ReportResolveServiceTests
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _answers As New Dictionary(Of String, String)
        Private ReadOnly _tokens As New List(Of String)

        Public Sub New()
            EndPoints.TargetEnvironment = TargetEnvironment.Local
            _listener.Prefixes.Add(EndPoints.LocalAddress & "/powerbi/")
            _listener.Start()
            Dim serving As New Thread(AddressOf Serve) With {.IsBackground = True}
            serving.Start()
            _answers("/powerbi/v1.0/myorg/reports") = "{""value"":[{""id"":""mine"",""name"":""Mine"",""embedUrl"":""https://embed/mine""}]}"
            _answers("/powerbi/v1.0/myorg/groups") = "{""value"":[{""id"":""ws1"",""name"":""Team""}]}"
            _answers("/powerbi/v1.0/myorg/groups/ws1/reports") = "{""value"":[{""id"":""r1"",""name"":""Sales"",""embedUrl"":""https://embed/r1""}]}"
        End Sub

        Private Sub Serve()
            Try
                While _listener.IsListening
                    Dim context = _listener.GetContext()
                    Dim answer As String = Nothing
                    SyncLock _answers
                        _tokens.Add(context.Request.Headers("Authorization"))
                        _answers.TryGetValue(context.Request.Url.AbsolutePath, answer)
                    End SyncLock
                    context.Response.StatusCode = If(answer Is Nothing, 404, 200)
                    Dim body = Encoding.UTF8.GetBytes(If(answer, ""))
                    context.Response.OutputStream.Write(body, 0, body.Length)
                    context.Response.Close()
                End While
            Catch ex As HttpListenerException
            Catch ex As ObjectDisposedException
            End Try
        End Sub

        Private Shared Function NewService() As ReportResolveService
            Return New ReportResolveService(New PowerBiRestService(Function() Task.FromResult("token-1")))
        End Function

        <Fact>
        Public Sub AReportIsFoundInItsWorkspaceOrInTheUsersOwn()
            Dim service = NewService()

            Dim report = service.GetReportResolveInfoAsync("r1").Result
            Dim own = service.GetReportResolveInfoAsync("mine").Result

            Assert.Equal({"ws1", "Team", "https://embed/r1"}, {report.WorkspaceId, report.WorkspaceName, report.EmbedUrl})
            Assert.Equal({"me", "https://embed/mine"}, {own.WorkspaceId, own.EmbedUrl})
            Assert.All(_tokens, Sub(header) Assert.Equal("Bearer token-1", header))
        End Sub

        <Fact>
        Public Sub AReportMissingFromTheListIsLookedForAgainThenRefused()
            Dim service = NewService()
            service.PreloadAsync().Wait()
            SyncLock _answers
                _answers("/powerbi/v1.0/myorg/groups/ws1/reports") = "{""value"":[{""id"":""r2"",""name"":""New"",""embedUrl"":""https://embed/r2""}]}"
            End SyncLock

            Assert.Equal("ws1", service.GetReportResolveInfoAsync("r2").Result.WorkspaceId)
            Dim refused = Assert.Throws(Of AggregateException)(Sub() service.GetReportResolveInfoAsync("gone").Wait())
            Assert.IsType(Of InaccessibleReportException)(refused.InnerException)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
            EndPoints.TargetEnvironment = TargetEnvironment.Production
        End Sub
    End Class
End Namespace
