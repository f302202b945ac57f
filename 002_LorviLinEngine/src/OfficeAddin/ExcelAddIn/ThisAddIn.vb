Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.OfficeAddin.ApplicationSpecificUpdater
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.ShortCuts

Namespace OfficeAddin.ExcelAddIn
    ''' <summary>
    ''' The add-in Excel loads. Office makes it with its Application, asks it for its ribbon, starts
    ''' it, and hands its automation object (ExcelMethods) to the other Office applications. At
    ''' start it creates the Excel engine, which then hears of the workbooks' new charts and sheets.
    ''' </summary>
    <ComVisible(True), ProgId("Jalbera.LorviLin.Excel")>
    Public Class ThisAddIn
        Inherits AddInBase
        Implements ILorviLinAddIn

        Public ReadOnly Property Application As MsExcel.Application
        Public ReadOnly Property Ribbon As ExcelRibbon
        Public ReadOnly Property Engine As ExcelEngine
        Public ReadOnly Property LorviLinAddInHelper As New LorviLinAddIn.LorviLinAddInHelper() Implements ILorviLinAddIn.LorviLinAddInHelper
        Public ReadOnly Property LorviLinAsyncUpdater As LorviLinAddIn.LorviLinAsyncUpdater Implements ILorviLinAddIn.LorviLinAsyncUpdater
        Public ReadOnly Property OAuth2ServiceFactory As OAuth2ServiceFactory Implements ILorviLinAddIn.OAuth2ServiceFactory

        Public Sub New(application As MsExcel.Application)
            _Application = application
        End Sub

        Private ReadOnly Property ILorviLinAddIn_CustomTaskPanes As CustomTaskPaneCollection Implements ILorviLinAddIn.CustomTaskPanes
            Get
                Return CustomTaskPanes
            End Get
        End Property

        Private Sub ThisAddIn_Startup(sender As Object, e As EventArgs) Handles Me.Startup
            Log.Info("LorviLin for Excel starting")
            _Engine = DirectCast(CreateCodeEngine(), ExcelEngine)
            _OAuth2ServiceFactory = New OAuth2ServiceFactory(EffectiveSettings.Instance)
            InitializeShortCuts()
            SpecificAddInStartup()
            _LorviLinAsyncUpdater = New LorviLinAddIn.LorviLinAsyncUpdater(Ribbon, Function() New NothingSpecificToUpdate())
            LorviLinAsyncUpdater.UpdateAsync()
        End Sub

        Private Sub ThisAddIn_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            SpecificAddInShutdown()
            Log.Info("LorviLin for Excel stopped")
        End Sub

        Protected Overrides Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            _Ribbon = New ExcelRibbon(Me)
            Return Ribbon
        End Function

        Protected Overrides Function RequestComAddInAutomationService() As Object
            Return New ExcelMethods()
        End Function

        Public Function CreateCodeEngine() As IEngine Implements ILorviLinAddIn.CreateCodeEngine
            Return New ExcelEngine(Application, CustomTaskPanes)
        End Function

        Public Sub InitializeShortCuts() Implements ILorviLinAddIn.InitializeShortCuts
            LorviLinAddIn.LorviLinAddInHelper.InitializeShortCuts(SupportedApplications.Excel)
        End Sub

        ''' <summary>The engine formats the charts the user makes, as chart objects or chart sheets.</summary>
        Public Sub SpecificAddInStartup() Implements ILorviLinAddIn.SpecificAddInStartup
            AddHandler Application.WorkbookNewChart, AddressOf Engine.OnWorkbookNewChart
            AddHandler Application.WorkbookNewSheet, AddressOf Engine.OnWorkbookNewSheet
        End Sub

        Public Sub SpecificAddInShutdown() Implements ILorviLinAddIn.SpecificAddInShutdown
            RemoveHandler Application.WorkbookNewChart, AddressOf Engine.OnWorkbookNewChart
            RemoveHandler Application.WorkbookNewSheet, AddressOf Engine.OnWorkbookNewSheet
        End Sub

        Public Function IsOfficeVersionEqualOrAbove(officeVersion As OfficeVersions) As Boolean Implements ILorviLinAddIn.IsOfficeVersionEqualOrAbove
            Return Integer.Parse(Application.Version.Split("."c)(0)) >= officeVersion
        End Function
    End Class
End Namespace
