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

Namespace OfficeAddin.PowerPointAddIn
    ''' <summary>
    ''' The add-in PowerPoint loads. Office makes it with its Application, asks it for its ribbon,
    ''' starts it, and hands its automation object (PptMethods) to the other Office applications.
    ''' At start it creates the PowerPoint engine, the shortcuts and the updates run in the
    ''' background; it stops once the engine says the last visible presentation has closed.
    ''' </summary>
    <ComVisible(True), ProgId("Jalbera.LorviLin.PowerPoint")>
    Public Class ThisAddIn
        Inherits AddInBase
        Implements ILorviLinAddIn

        Public ReadOnly Property Application As MsPowerPoint.Application
        Public ReadOnly Property Ribbon As PowerPointRibbon
        Public ReadOnly Property Engine As PowerpointEngine
        Public ReadOnly Property LorviLinAddInHelper As New LorviLinAddIn.LorviLinAddInHelper() Implements ILorviLinAddIn.LorviLinAddInHelper
        Public ReadOnly Property LorviLinAsyncUpdater As LorviLinAddIn.LorviLinAsyncUpdater Implements ILorviLinAddIn.LorviLinAsyncUpdater
        Public ReadOnly Property OAuth2ServiceFactory As OAuth2ServiceFactory Implements ILorviLinAddIn.OAuth2ServiceFactory

        Public Sub New(application As MsPowerPoint.Application)
            _Application = application
        End Sub

        Private ReadOnly Property ILorviLinAddIn_CustomTaskPanes As CustomTaskPaneCollection Implements ILorviLinAddIn.CustomTaskPanes
            Get
                Return CustomTaskPanes
            End Get
        End Property

        Private Sub ThisAddIn_Startup(sender As Object, e As EventArgs) Handles Me.Startup
            Log.Info("LorviLin for PowerPoint starting")
            _Engine = DirectCast(CreateCodeEngine(), PowerpointEngine)
            _OAuth2ServiceFactory = New OAuth2ServiceFactory(EffectiveSettings.Instance)
            InitializeShortCuts()
            SpecificAddInStartup()
            _LorviLinAsyncUpdater = New LorviLinAddIn.LorviLinAsyncUpdater(Ribbon, Function() NinjectKernel.Get(Of PowerPointSpecificUpdater)())
            LorviLinAsyncUpdater.UpdateAsync()
        End Sub

        Private Sub ThisAddIn_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            SpecificAddInShutdown()
            Log.Info("LorviLin for PowerPoint stopped")
        End Sub

        Protected Overrides Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            _Ribbon = New PowerPointRibbon(Me)
            Return Ribbon
        End Function

        Protected Overrides Function RequestComAddInAutomationService() As Object
            Return New PptMethods()
        End Function

        Public Function CreateCodeEngine() As IEngine Implements ILorviLinAddIn.CreateCodeEngine
            Return New PowerpointEngine(Application, CustomTaskPanes)
        End Function

        Public Sub InitializeShortCuts() Implements ILorviLinAddIn.InitializeShortCuts
            LorviLinAddIn.LorviLinAddInHelper.InitializeShortCuts(SupportedApplications.PowerPoint)
        End Sub

        ''' <summary>PowerPoint closes the add-in's panes once the last visible presentation is gone.</summary>
        Public Sub SpecificAddInStartup() Implements ILorviLinAddIn.SpecificAddInStartup
            AddHandler Engine.LorviLinExitRequired, AddressOf OnLorviLinExitRequired
        End Sub

        Public Sub SpecificAddInShutdown() Implements ILorviLinAddIn.SpecificAddInShutdown
            RemoveHandler Engine.LorviLinExitRequired, AddressOf OnLorviLinExitRequired
        End Sub

        Private Sub OnLorviLinExitRequired()
            Log.Info("LorviLin for PowerPoint: last visible presentation closed, closing the panes")
            CustomTaskPanes.Dispose()
        End Sub

        Public Function IsOfficeVersionEqualOrAbove(officeVersion As OfficeVersions) As Boolean Implements ILorviLinAddIn.IsOfficeVersionEqualOrAbove
            Return Integer.Parse(Application.Version.Split("."c)(0)) >= officeVersion
        End Function
    End Class
End Namespace
