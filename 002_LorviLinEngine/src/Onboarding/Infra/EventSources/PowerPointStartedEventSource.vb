' Raises PowerPointStarted the first time PowerPoint creates or opens a presentation. Both events
' route to the same handler. That handler dispatches and then removes both subscriptions, so
' whichever event comes first is the only one that counts.
Imports System.ComponentModel
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Onboarding.Infra.Events
Imports LorviLin.Common.Event

Namespace Onboarding.Infra.EventSources
    Partial Public Class PowerPointStartedEventSource
        Implements IEventSource

        Private ReadOnly _application As MsPowerPoint.Application
        Private ReadOnly _eventDispatcher As IEventDispatcher

        Public Sub New(application As MsPowerPoint.Application, eventDispatcher As IEventDispatcher)
            ' Only the application is checked here; the dispatcher is stored as given.
            If (application Is Nothing) Then Throw New ArgumentNullException(NameOf(application))

            _application = application
            _eventDispatcher = eventDispatcher
        End Sub

        Private Sub DispatchEvent(presentation As MsPowerPoint.Presentation)
            _eventDispatcher.Dispatch(New PowerPointStarted())
            ' Removing both handlers right after the dispatch keeps a later new or opened
            ' presentation from raising the event again.
            Me.RemoveHandlers()
        End Sub
    
        Public Sub Initialize() Implements IEventSource.Initialize
            AddHandler _application.AfterNewPresentation, AddressOf DispatchEvent
            AddHandler _application.PresentationOpen, AddressOf DispatchEvent
        End Sub

        Friend Sub RemoveHandlers()
            RemoveHandler _application.AfterNewPresentation, AddressOf DispatchEvent
            RemoveHandler _application.PresentationOpen, AddressOf DispatchEvent
        End Sub
End Class
End Namespace
