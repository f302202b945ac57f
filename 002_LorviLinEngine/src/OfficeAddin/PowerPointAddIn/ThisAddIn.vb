Imports System.Runtime.InteropServices
Imports LorviLin.Engine.Tools.ShortCuts
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.OfficeAddin.ApplicationSpecificUpdater
Imports LorviLin.Engine.OfficeAddin.LorviLinAddIn
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Event_Sources
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace OfficeAddin.PowerPointAddIn
    ''' <summary>
    ''' The add-in PowerPoint loads (see LorviLinAddInBase). It hands its automation object (PptMethods)
    ''' to the other Office applications, and stops once the engine says the last visible presentation
    ''' has closed.
    ''' </summary>
    <ComVisible(True), ProgId("Jalbera.LorviLin.PowerPoint")>
    Public Class ThisAddIn
        Inherits LorviLinAddInBase(Of MsPowerPoint.Application, PowerpointEngine, PowerPointRibbon)

        Public Sub New(application As MsPowerPoint.Application)
            MyBase.New(application, SupportedApplications.PowerPoint)
        End Sub

        Protected Overrides Function CreateRibbon() As PowerPointRibbon
            Return New PowerPointRibbon(Me)
        End Function

        Protected Overrides Function RequestComAddInAutomationService() As Object
            Return New PptMethods()
        End Function

        Public Overrides Function CreateCodeEngine() As IEngine
            Return New PowerpointEngine(Application, CustomTaskPanes)
        End Function

        Protected Overrides Function CreateSpecificUpdater() As IApplicationSpecificUpdater
            Return NinjectKernel.Get(Of PowerPointSpecificUpdater)()
        End Function

        ''' <summary>
        ''' PowerPoint closes the add-in's panes once the last visible presentation is gone, and a new
        ''' presentation brings the "new templates and styles" notice.
        ''' </summary>
        Public Overrides Sub SpecificAddInStartup()
            AddHandler Engine.LorviLinExitRequired, AddressOf OnLorviLinExitRequired
            StartTemplatesAndStylesNotice(Of PresentationCreated)(Function(dispatcher) New PresentationCreatedEventSource(Application, dispatcher))
        End Sub

        Public Overrides Sub SpecificAddInShutdown()
            RemoveHandler Engine.LorviLinExitRequired, AddressOf OnLorviLinExitRequired
        End Sub

        Private Sub OnLorviLinExitRequired()
            Log.Info("LorviLin for PowerPoint: last visible presentation closed, closing the panes")
            CustomTaskPanes.Dispose()
        End Sub
    End Class
End Namespace
