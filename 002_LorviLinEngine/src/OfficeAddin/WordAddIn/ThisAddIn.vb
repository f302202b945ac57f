Imports System.Runtime.InteropServices
Imports LorviLin.Engine.Tools.ShortCuts
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.OfficeAddin.LorviLinAddIn
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Engine.Onboarding.Infra.EventSources
Imports LorviLin.Engine.TemplatesAndStyles.Infra.Event_Sources
Imports LorviLin.Engine.Word.TextLinkHighlight

Namespace OfficeAddin.WordAddIn
    ''' <summary>
    ''' The add-in Word loads (see LorviLinAddInBase). It hands its automation object (WordMethods) to
    ''' the other Office applications, and starts the event sources that follow Word.
    ''' </summary>
    <ComVisible(True), ProgId("Jalbera.LorviLin.Word")>
    Public Class ThisAddIn
        Inherits LorviLinAddInBase(Of MsWord.Application, WordEngine, WordRibbon)

        Public ReadOnly Property EventDispatcher As IEventDispatcher = New EventDispatcher()

        Public Sub New(application As MsWord.Application)
            MyBase.New(application, SupportedApplications.Word)
        End Sub

        Protected Overrides Function CreateRibbon() As WordRibbon
            Return New WordRibbon(Me)
        End Function

        Protected Overrides Function RequestComAddInAutomationService() As Object
            Return New WordMethods()
        End Function

        Public Overrides Function CreateCodeEngine() As IEngine
            Return New WordEngine(Application, CustomTaskPanes)
        End Function

        ''' <summary>
        ''' Word's start, once one document is open, goes through the dispatcher to the text links'
        ''' highlighting, switched on the first time; a new document brings the "new templates and
        ''' styles" notice.
        ''' </summary>
        Public Overrides Sub SpecificAddInStartup()
            StartTemplatesAndStylesNotice(Of DocumentCreated)(Function(dispatcher) New DocumentCreatedEventSource(Application, dispatcher))
            Dim textHighlight As New TextHighlightEventProcessor(EventDispatcher, New TextLinkHightlightService(Application), SystemState.Instance)
            textHighlight.Initialize()
            Dim wordStarted As New WordStartedEventSource(Application, EventDispatcher)
            wordStarted.Initialize()
        End Sub
    End Class
End Namespace
