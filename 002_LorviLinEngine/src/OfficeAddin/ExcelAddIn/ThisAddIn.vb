Imports System.Runtime.InteropServices
Imports LorviLin.Engine.Tools.ShortCuts
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.OfficeAddin.LorviLinAddIn
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Event_Sources

Namespace OfficeAddin.ExcelAddIn
    ''' <summary>
    ''' The add-in Excel loads (see LorviLinAddInBase). It hands its automation object (ExcelMethods)
    ''' to the other Office applications; its engine hears of the workbooks' new charts and sheets, and the
    ''' Excel links of the workbooks' opening, saving and closing.
    ''' </summary>
    <ComVisible(True), ProgId("Jalbera.LorviLin.Excel")>
    Public Class ThisAddIn
        Inherits LorviLinAddInBase(Of MsExcel.Application, ExcelEngine, ExcelRibbon)

        Public Sub New(application As MsExcel.Application)
            MyBase.New(application, SupportedApplications.Excel)
        End Sub

        Protected Overrides Function CreateRibbon() As ExcelRibbon
            Return New ExcelRibbon(Me)
        End Function

        Protected Overrides Function RequestComAddInAutomationService() As Object
            Return New ExcelMethods()
        End Function

        Public Overrides Function CreateCodeEngine() As IEngine
            Return New ExcelEngine(Application, CustomTaskPanes)
        End Function

        ''' <summary>
        ''' The engine formats the charts the user makes, as chart objects or chart sheets; a new
        ''' workbook brings the "new templates and styles" notice.
        ''' </summary>
        Public Overrides Sub SpecificAddInStartup()
            AddHandler Application.WorkbookNewChart, AddressOf Engine.OnWorkbookNewChart
            AddHandler Application.WorkbookNewSheet, AddressOf Engine.OnWorkbookNewSheet
            ExportID.AddWorkbookHandlers(Application)
            StartTemplatesAndStylesNotice(Of WorkbookCreated)(Function(dispatcher) New WorkbookCreatedEventSource(Application, dispatcher))
        End Sub

        Public Overrides Sub SpecificAddInShutdown()
            RemoveHandler Application.WorkbookNewChart, AddressOf Engine.OnWorkbookNewChart
            RemoveHandler Application.WorkbookNewSheet, AddressOf Engine.OnWorkbookNewSheet
            ExportID.RemoveWorkbookHandlers(Application)
        End Sub
    End Class
End Namespace
