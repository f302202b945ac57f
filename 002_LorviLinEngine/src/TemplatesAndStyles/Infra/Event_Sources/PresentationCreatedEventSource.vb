' Turns PowerPoint's AfterNewPresentation application event into a PresentationCreated event on
' the dispatcher. Nothing is dispatched until Initialize subscribes, and calling Initialize twice
' subscribes twice, so each new presentation would then dispatch two events.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.[Event]
Imports LorviLin.Engine.Onboarding.Infra.Events

Namespace TemplatesAndStyles.Infra.Event_Sources
''' <summary>
''' Dispatch <see cref="PresentationCreated" /> typed event when creating a presentation
''' </summary>
Public Class PresentationCreatedEventSource
    Implements IEventSource

    Private ReadOnly _application As Application
    Private ReadOnly _eventDispatcher As IEventDispatcher

    ''' <param name="application">The powerpoint application</param>
    ''' <param name="eventDispatcher">The eventDispatcher</param>
    Public Sub New(application As Application, eventDispatcher As IEventDispatcher)
        _application = application
        _eventDispatcher = eventDispatcher
    End Sub

    ''' <summary>
    ''' The signature matches the AfterNewPresentation event so AddressOf can bind it; the
    ''' presentation itself is dropped and subscribers receive no reference to it.
    ''' </summary>
    Private Sub Dispatch(pres As Presentation)
        _eventDispatcher.Dispatch(New PresentationCreated())
    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize
        AddHandler _application.AfterNewPresentation, AddressOf Dispatch
    End Sub
End Class
End Namespace
