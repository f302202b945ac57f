Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Service.Interface

Namespace PowerBiV2.Service
    ''' <summary>
    ''' Finds the workspace and the current embed URL of a report among all the reports the user can
    ''' read. The list is loaded once and loaded again when a report is not in it, as it may be new.
    ''' </summary>
    Friend Class ReportResolveService
        Implements IReportResolveService

        ''' <summary>
        ''' The workspace id the Power BI service gives the user's own reports.
        ''' </summary>
        Private Const MyWorkspaceId As String = "me"
        Private Const MyWorkspaceName As String = "My workspace"

        Private ReadOnly _restService As IPowerBiRestService
        Private ReadOnly _lock As New Object()
        Private _reports As Task(Of Dictionary(Of String, ReportResolveInfo))

        Public Sub New(restService As IPowerBiRestService)
            _restService = restService
        End Sub

        Public Function PreloadAsync() As Task Implements IReportResolveService.PreloadAsync
            Return GetReportsAsync(False)
        End Function

        Public Async Function GetReportResolveInfoAsync(reportId As String) As Task(Of IReportResolveService.IReportResolveInfo) Implements IReportResolveService.GetReportResolveInfoAsync
            Dim info As ReportResolveInfo = Nothing
            If (Await GetReportsAsync(False)).TryGetValue(reportId, info) Then Return info
            If (Await GetReportsAsync(True)).TryGetValue(reportId, info) Then Return info
            Throw New InaccessibleReportException()
        End Function

        ''' <summary>
        ''' A failed load is not kept, so the next call tries again.
        ''' </summary>
        Private Function GetReportsAsync(reload As Boolean) As Task(Of Dictionary(Of String, ReportResolveInfo))
            SyncLock _lock
                If reload OrElse _reports Is Nothing OrElse _reports.IsFaulted OrElse _reports.IsCanceled Then
                    _reports = LoadReportsAsync()
                End If
                Return _reports
            End SyncLock
        End Function

        Private Async Function LoadReportsAsync() As Task(Of Dictionary(Of String, ReportResolveInfo))
            Dim reports As New Dictionary(Of String, ReportResolveInfo)
            For Each report In Await _restService.GetUserReportsAsync()
                reports(report.Id) = New ReportResolveInfo(MyWorkspaceId, MyWorkspaceName, report.EmbedUrl)
            Next
            For Each workspace In Await _restService.GetWorkspacesAsync()
                For Each report In Await _restService.GetWorkspaceReportsAsync(workspace.Id)
                    reports(report.Id) = New ReportResolveInfo(workspace.Id, workspace.Name, report.EmbedUrl)
                Next
            Next
            Return reports
        End Function

        Private Class ReportResolveInfo
            Implements IReportResolveService.IReportResolveInfo

            Public ReadOnly Property WorkspaceId As String Implements IReportResolveService.IReportResolveInfo.WorkspaceId
            Public ReadOnly Property WorkspaceName As String Implements IReportResolveService.IReportResolveInfo.WorkspaceName
            Public ReadOnly Property EmbedUrl As String Implements IReportResolveService.IReportResolveInfo.EmbedUrl

            Public Sub New(workspaceId As String, workspaceName As String, embedUrl As String)
                Me.WorkspaceId = workspaceId
                Me.WorkspaceName = workspaceName
                Me.EmbedUrl = embedUrl
            End Sub
        End Class
    End Class
End Namespace
