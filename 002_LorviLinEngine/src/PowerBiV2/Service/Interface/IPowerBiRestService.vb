' Fetches, asynchronously, all workspaces, the user's own reports, or the reports of one
' workspace, reusing the older model types through import aliases.
Imports Report = LorviLin.Engine.PowerBi.Model.Report
Imports Workspace = LorviLin.Engine.PowerBi.Model.Workspace

Namespace PowerBiV2.Service.Interface
    Friend Interface IPowerBiRestService
        Function GetWorkspacesAsync() As Task(Of List(Of Workspace))
        Function GetUserReportsAsync() As Task(Of List(Of Report))
        Function GetWorkspaceReportsAsync(workspaceId As String) As Task(Of List(Of Report))
    End Interface
End Namespace
