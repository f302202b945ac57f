' Relays Word's WindowSelectionChange application event to the dispatcher as a SelectionChanged
' event carrying the new Selection. Nothing is dispatched until Initialize subscribes.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.[Event]

Namespace Word.ContextualMenu.Event.EventSources
Public Class SelectionChangedEventSource
    Implements IEventSource

    Private ReadOnly _application As Application
    Private ReadOnly _eventDispatcher As IEventDispatcher

    Public Sub New(application As Application, eventDispatcher As IEventDispatcher)
        _application = application
        _eventDispatcher = eventDispatcher
    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize
        AddHandler _application.WindowSelectionChange, AddressOf RaiseSelectionChanged
    End Sub

    ''' <summary>
    ''' The Selection object is passed on as received; nothing is filtered or copied here.
    ''' </summary>
    Private Sub RaiseSelectionChanged(sel As Selection)
        _eventDispatcher.Dispatch(New SelectionChanged(sel))
    End Sub
End Class
End Namespace
