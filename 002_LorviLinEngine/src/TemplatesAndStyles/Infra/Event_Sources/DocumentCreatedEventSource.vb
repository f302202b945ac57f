' Turns Word's NewDocument application event into a DocumentCreated event on the dispatcher.
' Nothing is dispatched until Initialize subscribes, and calling Initialize twice subscribes
' twice, so each new document would then dispatch two events.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.[Event]
Imports LorviLin.Engine.Onboarding.Infra.Events

Namespace TemplatesAndStyles.Infra.Event_Sources
''' <summary>
''' Dispatch <see cref="DocumentCreated" /> typed event when creating a document
''' </summary>
Public Class DocumentCreatedEventSource
    Implements IEventSource

    Private ReadOnly _application As Application
    Private ReadOnly _eventDispatcher As IEventDispatcher

    ''' <param name="application">The Word application</param>
    ''' <param name="eventDispatcher">The eventDispatcher</param>
    Public Sub New(application As Application, eventDispatcher As IEventDispatcher)
        _application = application
        _eventDispatcher = eventDispatcher
    End Sub

    ''' <summary>
    ''' The signature matches the NewDocument event so AddressOf can bind it; the document itself is
    ''' dropped and subscribers receive no reference to it.
    ''' </summary>
    Private Sub Dispatch(doc As Document)
        _eventDispatcher.Dispatch(New DocumentCreated())
    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize
        AddHandler _application.NewDocument, AddressOf Dispatch
    End Sub
End Class
End Namespace
