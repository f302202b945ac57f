Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Tools.ShortCuts
Imports LorviLin.Common.Event
Imports LorviLin.Common.Logging
Imports LorviLin.Common.SharePoint.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.OfficeAddin.ApplicationSpecificUpdater
Imports LorviLin.Engine.TemplatesAndStyles.Infra
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace OfficeAddin.LorviLinAddIn
    ''' <summary>
    ''' What the add-in class of each host (ThisAddIn) shares. Office makes it with its Application,
    ''' asks it for its ribbon and starts it; at start it creates the host's engine, the SharePoint
    ''' access the libraries share, the shortcuts, what the host adds (SpecificAddInStartup) and the
    ''' updates run in the background.
    ''' </summary>
    Public MustInherit Class LorviLinAddInBase(Of TApplication, TEngine As IEngine, TRibbon As {LorviLinRibbon, IRibbonExtensibility, IRibbonUpdater})
        Inherits AddInBase
        Implements ILorviLinAddIn

        Private ReadOnly _host As SupportedApplications

        Public ReadOnly Property Application As TApplication
        Public ReadOnly Property Ribbon As TRibbon
        Public ReadOnly Property Engine As TEngine
        Public ReadOnly Property LorviLinAddInHelper As New LorviLinAddInHelper() Implements ILorviLinAddIn.LorviLinAddInHelper
        Public ReadOnly Property LorviLinAsyncUpdater As LorviLinAsyncUpdater Implements ILorviLinAddIn.LorviLinAsyncUpdater
        Public ReadOnly Property OAuth2ServiceFactory As OAuth2ServiceFactory Implements ILorviLinAddIn.OAuth2ServiceFactory

        Protected Sub New(application As TApplication, host As SupportedApplications)
            _Application = application
            _host = host
        End Sub

        Private ReadOnly Property ILorviLinAddIn_CustomTaskPanes As CustomTaskPaneCollection Implements ILorviLinAddIn.CustomTaskPanes
            Get
                Return CustomTaskPanes
            End Get
        End Property

        Private Sub LorviLinAddIn_Startup(sender As Object, e As EventArgs) Handles Me.Startup
            Log.Info($"LorviLin for {_host} starting")
            _Engine = DirectCast(CreateCodeEngine(), TEngine)
            _OAuth2ServiceFactory = New OAuth2ServiceFactory(EffectiveSettings.Instance)
            SharePointService.SetFactoryMethod(Function() New SharePointService(New SharePointContextFactory(New InteractiveAuthenticationBehavior(), EffectiveSettings.Instance.SharePointApp.Convert())))
            InitializeShortCuts()
            SpecificAddInStartup()
            _LorviLinAsyncUpdater = New LorviLinAsyncUpdater(Ribbon, AddressOf CreateSpecificUpdater)
            LorviLinAsyncUpdater.UpdateAsync()
        End Sub

        Private Sub LorviLinAddIn_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            SpecificAddInShutdown()
            Log.Info($"LorviLin for {_host} stopped")
        End Sub

        Protected NotOverridable Overrides Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            _Ribbon = CreateRibbon()
            Return Ribbon
        End Function

        Protected MustOverride Function CreateRibbon() As TRibbon

        ''' <summary>What the background update does for this host only.</summary>
        Protected Overridable Function CreateSpecificUpdater() As IApplicationSpecificUpdater
            Return New NothingSpecificToUpdate()
        End Function

        Public MustOverride Function CreateCodeEngine() As IEngine Implements ILorviLinAddIn.CreateCodeEngine

        Public Sub InitializeShortCuts() Implements ILorviLinAddIn.InitializeShortCuts
            LorviLinAddIn.LorviLinAddInHelper.InitializeShortCuts(_host)
        End Sub

        Public MustOverride Sub SpecificAddInStartup() Implements ILorviLinAddIn.SpecificAddInStartup

        ''' <summary>
        ''' Starts the "new templates and styles" notice of the host: its source dispatches TEvent (a
        ''' new presentation, workbook or document) to the processor, which shows the notice while
        ''' customizations wait to be installed.
        ''' </summary>
        Protected Shared Sub StartTemplatesAndStylesNotice(Of TEvent As IEvent)(createSource As Func(Of IEventDispatcher, IEventSource))
            createSource(NinjectKernel.Get(Of IEventDispatcher)()).Initialize()
            NinjectKernel.Get(Of TemplatesAndStylesOutdatedEventProcessor)().Bind(Of TEvent)()
        End Sub

        Public Overridable Sub SpecificAddInShutdown() Implements ILorviLinAddIn.SpecificAddInShutdown
        End Sub

        Public Function IsOfficeVersionEqualOrAbove(officeVersion As OfficeVersions) As Boolean Implements ILorviLinAddIn.IsOfficeVersionEqualOrAbove
            Return Integer.Parse(CStr(CObj(Application).Version).Split("."c)(0)) >= officeVersion
        End Function
    End Class
End Namespace
