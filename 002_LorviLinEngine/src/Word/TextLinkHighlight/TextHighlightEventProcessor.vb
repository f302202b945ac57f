' Turns on Word field shading for text links once, on the first Word start after this processor is
' initialized. Initialize subscribes to WordStarted, and Process acts only on that exact type. It
' then checks and sets a flag in ISystemState, so later starts leave the user's own setting
' untouched.
Imports LorviLin.Common.Event
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Onboarding.Infra.Events

Namespace Word.TextLinkHighlight
Public Class TextHighlightEventProcessor
    Implements IEventProcessor

    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _textLinkHightlightService As TextLinkHightlightService
    Private ReadOnly _systemState As ISystemState

    Public Sub New(eventDispatcher As IEventDispatcher,
                   textLinkHightlightService As TextLinkHightlightService,
                   systemState As ISystemState)
        _eventDispatcher = eventDispatcher
        _textLinkHightlightService = textLinkHightlightService
        _systemState = systemState
    End Sub

    Public Sub Initialize() Implements IEventProcessor.Initialize
        _eventDispatcher.Subscribe(Of WordStarted)(Me)
    End Sub

    Public Sub Process(e As IEvent) Implements IEventProcessor.Process
        ' The exact type is compared, so a subclass of WordStarted would be ignored.
        If e.GetType() = GetType(WordStarted) Then
            ForceTextLinkHighlightIfNeeded()
        End If
    End Sub

    Private Sub ForceTextLinkHighlightIfNeeded()
        If _systemState.HighlightTextLinksInWordHasBeenForced Then
            Return
        End If

        _textLinkHightlightService.HighlightTextLink = True
        ' The flag is set only after the setter returns, so if the setter throws, forcing is tried
        ' again on the next start.
        _systemState.HighlightTextLinksInWordHasBeenForced = True
    End Sub
End Class
End Namespace
