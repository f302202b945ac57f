' Resolves a report id to its workspace id, workspace name and embed URL, and offers a separate
' preload task.
Namespace PowerBiV2.Service.Interface
    Public Interface IReportResolveService
        Function GetReportResolveInfoAsync(reportId As String) As Task(Of IReportResolveInfo)
        Function PreloadAsync() As Task

        Interface IReportResolveInfo
            ReadOnly Property WorkspaceId As String
            ReadOnly Property WorkspaceName As String
            ReadOnly Property EmbedUrl As String
        End Interface
    End Interface
End Namespace
