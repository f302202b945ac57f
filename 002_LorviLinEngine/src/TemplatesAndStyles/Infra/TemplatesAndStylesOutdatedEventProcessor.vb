' Shows a toaster saying new templates and styles are ready and apps must be closed to finish
' installing. It is throttled so the toaster appears at most once per interval. Bind(Of T)
' subscribes the processor to whichever event types the caller chooses, and every processed event,
' whatever its type, runs the same check. The check first asks the retrieval service whether any
' customization is ready to install. It then compares the current UTC time with
' _timeNextActionAllowed, which starts at construction time, so the first qualifying event shows
' the toaster at once.
Imports LorviLin.Common.[Event]
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels

Namespace TemplatesAndStyles.Infra
Public Class TemplatesAndStylesOutdatedEventProcessor
    Implements IEventProcessor

    Private ReadOnly _toasterDisplayer As IToasterDisplayer
    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _customizationRetrievalService As ICustomizationRetrievalService
    Private ReadOnly _interval As TimeSpan
    ''' <summary>
    ''' Earliest UTC time the toaster may show again; moved forward only after a toaster is
    ''' displayed.
    ''' </summary>
    Private _timeNextActionAllowed As Date

    Private ReadOnly Property UtcNow As Date
        Get
            Return Date.UtcNow
        End Get
    End Property

    Public Sub New(toasterDisplayer As IToasterDisplayer,
                   eventDispatcher As IEventDispatcher,
                   customizationRetrievalService As ICustomizationRetrievalService,
                   interval As TimeSpan)
        _toasterDisplayer = toasterDisplayer
        _eventDispatcher = eventDispatcher
        _customizationRetrievalService = customizationRetrievalService
        _interval = interval
        _timeNextActionAllowed = UtcNow
    End Sub

    Public Sub Bind(Of TEvent As IEvent)()
        _eventDispatcher.Subscribe(Of TEvent)(Me)
    End Sub

    ''' <summary>Nothing to prepare: Bind subscribes the processor to the events it handles.</summary>
    Public Sub Initialize() Implements IEventProcessor.Initialize
    End Sub

    Public Sub Process(e As IEvent) Implements IEventProcessor.Process
        DisplayToasterIfNeeded()
    End Sub

    Private Sub DisplayToasterIfNeeded()
        ' Runs before the throttle test, so the service is queried on every event, and events with
        ' nothing to install neither log nor consume the interval.
        If Not _customizationRetrievalService.GetOrderedCustomizationsReadyToInstall().Any Then Return
        Dim currentUtc = Me.UtcNow

        ' Strictly earlier only: an event arriving exactly at the allowed time shows the toaster.
        If currentUtc < _timeNextActionAllowed Then
            Log.Info($"{NameOf(TemplatesAndStylesOutdatedEventProcessor)}: Toaster was not displayed due to throttling. Next time allowed: {_timeNextActionAllowed} (UTC)")
            Return
        End If

        WarnNewTemplatesAndStylesExist()
        ' With a 30-minute interval, a toaster shown at 10:00 sets the next allowed time to 10:30.
        ' An event at 10:20 is then logged and skipped. A zero interval disables throttling.
        _timeNextActionAllowed = currentUtc + _interval
    End Sub

    Private Sub WarnNewTemplatesAndStylesExist()
        Dim toaster = New ToasterViewModel(Messages.Instance.CustomizationExchange.CloseAppsToFinalizeInstallation,
                                           Messages.Instance.CustomizationExchange.NewTemplatesAndStylesAvailableTitle)
        _toasterDisplayer.Display(toaster)
    End Sub

    ''' <summary>
    ''' Lifts any pending throttle so the next qualifying event shows the toaster immediately.
    ''' </summary>
    Public Sub ResetNextTimeActionAllowedToNow()
        _timeNextActionAllowed = UtcNow
    End Sub
End Class
End Namespace
