Imports Ninject
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.PowerBiV2.View

Namespace PowerBiV2.Service
    ''' <summary>
    ''' What the user does in one view that another view answers: a sign-in made in the update pane
    ''' reaches the import window, and "go to source" opens the import window on the visual's page.
    ''' </summary>
    Friend Class UserEventService
        Implements IUserEventService

        Public Event Authenticated() Implements IUserEventService.Authenticated

        Private ReadOnly _kernel As IKernel
        Private ReadOnly _reportResolveService As IReportResolveService
        Private ReadOnly _urlService As IUrlService

        ''' <summary>
        ''' The import window is taken from the kernel when needed, so it is not created before the
        ''' user asks for it.
        ''' </summary>
        Public Sub New(kernel As IKernel, reportResolveService As IReportResolveService, urlService As IUrlService)
            _kernel = kernel
            _reportResolveService = reportResolveService
            _urlService = urlService
        End Sub

        Public Async Function GoToSource(reportId As String, pageName As String) As Task Implements IUserEventService.GoToSource
            Dim info = Await _reportResolveService.GetReportResolveInfoAsync(reportId)
            Dim window = _kernel.Get(Of ImportWindow)()
            window.BringToFront()
            window.GoToPath(_urlService.GetPathToReportPage(info.WorkspaceId, reportId, pageName))
        End Function

        Public Sub OpenImportWindow() Implements IUserEventService.OpenImportWindow
            _kernel.Get(Of ImportWindow)().BringToFront()
        End Sub

        Public Sub RaiseAuthenticated() Implements IUserEventService.RaiseAuthenticated
            RaiseEvent Authenticated()
        End Sub
    End Class
End Namespace
