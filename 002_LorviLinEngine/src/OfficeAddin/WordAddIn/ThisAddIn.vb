Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Event
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.OfficeAddin.ApplicationSpecificUpdater
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Event_Sources
Imports LorviLin.Engine.Tools.ShortCuts
Imports LorviLin.Engine.Word.ContextualMenu.Event.EventSources

Namespace OfficeAddin.WordAddIn
    ''' <summary>
    ''' The add-in Word loads. Office makes it with its Application, asks it for its ribbon, starts
    ''' it, and hands its automation object (WordMethods) to the other Office applications. At
    ''' start it creates the Word engine and the event sources that follow the documents.
    ''' </summary>
    <ComVisible(True), ProgId("Jalbera.LorviLin.Word")>
    Public Class ThisAddIn
        Inherits AddInBase
        Implements ILorviLinAddIn

        Public ReadOnly Property Application As MsWord.Application
        Public ReadOnly Property Ribbon As WordRibbon
        Public ReadOnly Property Engine As WordEngine
        Public ReadOnly Property LorviLinAddInHelper As New LorviLinAddIn.LorviLinAddInHelper() Implements ILorviLinAddIn.LorviLinAddInHelper
        Public ReadOnly Property LorviLinAsyncUpdater As LorviLinAddIn.LorviLinAsyncUpdater Implements ILorviLinAddIn.LorviLinAsyncUpdater
        Public ReadOnly Property OAuth2ServiceFactory As OAuth2ServiceFactory Implements ILorviLinAddIn.OAuth2ServiceFactory

        Public Sub New(application As MsWord.Application)
            _Application = application
            AddHandler Startup, AddressOf ThisAddIn_Startup
            AddHandler Shutdown, AddressOf ThisAddIn_Shutdown
        End Sub

        Private ReadOnly Property ILorviLinAddIn_CustomTaskPanes As CustomTaskPaneCollection Implements ILorviLinAddIn.CustomTaskPanes
            Get
                Return CustomTaskPanes
            End Get
        End Property

        Private Sub ThisAddIn_Startup(sender As Object, e As EventArgs)
            Log.Info("LorviLin for Word starting")
            _Engine = DirectCast(CreateCodeEngine(), WordEngine)
            _OAuth2ServiceFactory = New OAuth2ServiceFactory(EffectiveSettings.Instance)
            InitializeShortCuts()
            SpecificAddInStartup()
            _LorviLinAsyncUpdater = New LorviLinAddIn.LorviLinAsyncUpdater(Ribbon, Function() New NothingSpecificToUpdate())
            LorviLinAsyncUpdater.UpdateAsync()
        End Sub

        Private Sub ThisAddIn_Shutdown(sender As Object, e As EventArgs)
            SpecificAddInShutdown()
            Log.Info("LorviLin for Word stopped")
        End Sub

        Protected Overrides Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            _Ribbon = New WordRibbon(Me)
            Return Ribbon
        End Function

        Protected Overrides Function RequestComAddInAutomationService() As Object
            Return New WordMethods()
        End Function

        Public Function CreateCodeEngine() As IEngine Implements ILorviLinAddIn.CreateCodeEngine
            Return New WordEngine(Application, CustomTaskPanes)
        End Function

        Public Sub InitializeShortCuts() Implements ILorviLinAddIn.InitializeShortCuts
            Dim repository = NinjectKernel.Get(Of ShortCutsRepository)()
            repository.InitializeApplicationShortCuts(SupportedApplications.Word, New List(Of ShortCutItem)())
            LorviLinAddIn.LorviLinAddInHelper.ShortCutsRepository = repository
        End Sub

        ''' <summary>The document events go to the event sources, which hand them to the dispatcher's processors.</summary>
        Public Sub SpecificAddInStartup() Implements ILorviLinAddIn.SpecificAddInStartup
            Dim selectionChanged As New SelectionChangedEventSource(Application, EventDispatcher)
            selectionChanged.Initialize()
            Dim documentCreated As New DocumentCreatedEventSource(Application, EventDispatcher)
            documentCreated.Initialize()
        End Sub

        Public Sub SpecificAddInShutdown() Implements ILorviLinAddIn.SpecificAddInShutdown
        End Sub

        Public ReadOnly Property EventDispatcher As IEventDispatcher = New EventDispatcher()

        Public Function IsOfficeVersionEqualOrAbove(officeVersion As OfficeVersions) As Boolean Implements ILorviLinAddIn.IsOfficeVersionEqualOrAbove
            Return Integer.Parse(Application.Version.Split("."c)(0)) >= officeVersion
        End Function
    End Class
End Namespace
