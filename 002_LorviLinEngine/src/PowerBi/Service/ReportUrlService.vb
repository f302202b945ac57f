Imports LorviLin.Common.Enums
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBiV2.Service
Imports LorviLin.Engine.PowerBiV2.Service.Interface

Namespace PowerBi.Service
    ''' <summary>
    ''' Where the user's reports are, for the update pane and its "go to source": one list of the
    ''' reports the signed-in user can read, kept until Reset (sign-out).
    ''' </summary>
    Friend NotInheritable Class ReportUrlService
        Private Shared _resolveService As IReportResolveService = CreateResolveService()

        Private Sub New()
        End Sub

        Private Shared Function CreateResolveService() As IReportResolveService
            Return New ReportResolveService(New PowerBiRestService(
                Function() AuthenticationTokenService.GetPowerBiTokenAsync(AuthenticationTokenService.PowerBiScopes, TokenOptions.TryCacheOrThrow)))
        End Function

        Public Shared Function PreloadReportsUrl() As Task
            Return _resolveService.PreloadAsync()
        End Function

        Public Shared Async Function GetWorkspaceForReport(reportId As String) As Task(Of String)
            Return (Await Resolve(reportId)).WorkspaceId
        End Function

        ''' <summary>
        ''' Brings the visual's workspace name and embed URL up to date before it is captured again.
        ''' </summary>
        Public Shared Async Function UpdateVisualMetadata(visual As VisualScreenshotData) As Task
            Dim info = Await Resolve(visual.VisualConfiguration.Id)
            visual.VisualMetadata.WorkspaceName = info.WorkspaceName
            visual.VisualConfiguration.EmbedUrl = info.EmbedUrl
        End Function

        Public Shared Sub Reset()
            _resolveService = CreateResolveService()
        End Sub

        Private Shared Async Function Resolve(reportId As String) As Task(Of IReportResolveService.IReportResolveInfo)
            Try
                Return Await _resolveService.GetReportResolveInfoAsync(reportId)
            Catch ex As PowerBiV2.Exceptions.InaccessibleReportException
                Throw New InaccessibleReportException()
            End Try
        End Function
    End Class
End Namespace
