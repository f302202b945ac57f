' Gives the import and update page addresses and builds the path to a report page.
Namespace PowerBiV2.Service.Interface
    Public Interface IUrlService
        ReadOnly Property ImportPage As Uri
        ReadOnly Property UpdatePage As Uri
        Function GetPathToReportPage(workspaceId As String, reportId As String, pageName As String) As String
    End Interface
End Namespace
