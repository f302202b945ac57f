' Goes to the source page of a report, opens the import window, and exposes an Authenticated event
' that RaiseAuthenticated targets.
Namespace PowerBiV2.Service.Interface
    Public Interface IUserEventService
        Event Authenticated()

        Function GoToSource(reportId As String, pageName As String) As Task
        Sub OpenImportWindow()
        Sub RaiseAuthenticated()
    End Interface
End Namespace
