' Turns Word selection changes into TextSelected events when the selected text has at least two
' characters; a one-character selection or a Text of Nothing dispatches nothing.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.Event

Namespace Word.ContextualMenu.Event.EventSources
  Public Class TextSelectedEventSource
    Implements IEventSource, IEventProcessor

    Private ReadOnly _eventDispatcher As IEventDispatcher

    Public Sub New(eventDispatcher As IEventDispatcher)
      _eventDispatcher = eventDispatcher
    End Sub

    Public Sub Initialize() Implements IEventSource.Initialize, IEventProcessor.Initialize
      _eventDispatcher.Subscribe(Of SelectionChanged)(Me)
    End Sub

    ''' <summary>
    ''' Only SelectionChanged is subscribed, so any other event type raises ArgumentException.
    ''' </summary>
    Public Sub Process(e As IEvent) Implements IEventProcessor.Process
      Select Case e.GetType()
        Case GetType(SelectionChanged)
          Dim selectionChanged = CType(e, SelectionChanged)
          OnSelectionChanged(selectionChanged.Selection)
        Case Else
          Throw New ArgumentException("e")
      End Select
    End Sub

    Private Sub OnSelectionChanged(selection As Selection)
      If selection.Text IsNot Nothing AndAlso
         selection.Text.Length >= 2 Then
        _eventDispatcher.Dispatch(New TextSelected())
      End If
    End Sub
  End Class
End Namespace
