' Infers slide deletion from PowerPoint's slide selection changes. On each change it compares the
' presentation's slide count with the count seen last time, and raises SlideDeleted when the count
' dropped. The application event is hooked on the first subscriber and unhooked after the last
' one.
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.UserEvents
    Public Class SlideDeletedEventSource
        Implements ISlideDeletedEventSource

        Private ReadOnly _presentation As Presentation
        Private ReadOnly _application As Application
        ''' <summary>
        ''' Starts at 0, so the first selection change only records the count and never raises.
        ''' </summary>
        Private _numberOfSlidesBefore As Integer
        Private ReadOnly _eventHandlers As New HashSet(Of ISlideDeletedEventSource.SlideDeletedEventHandler)

        Public Sub New(presentation As Presentation, application As Application)
            _presentation = presentation
            _application = application
        End Sub

        ''' <summary>
        ''' PowerPoint's slide selection is followed only while a handler listens.
        ''' </summary>
        Public Custom Event SlideDeleted As ISlideDeletedEventSource.SlideDeletedEventHandler Implements ISlideDeletedEventSource.SlideDeleted
            AddHandler(value As ISlideDeletedEventSource.SlideDeletedEventHandler)
                If _eventHandlers.Count = 0 Then AddHandler _application.SlideSelectionChanged, AddressOf OnSlideSelectionChanged
                _eventHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As ISlideDeletedEventSource.SlideDeletedEventHandler)
                _eventHandlers.Remove(value)
                If _eventHandlers.Count = 0 Then RemoveHandler _application.SlideSelectionChanged, AddressOf OnSlideSelectionChanged
            End RemoveHandler
            RaiseEvent()
                RaiseSlideDeleted()
            End RaiseEvent
        End Event

        Private Sub RaiseSlideDeleted()
            _eventHandlers.ForEach(Sub(handler) handler.Invoke())
        End Sub

        Private Sub OnSlideSelectionChanged(sldrange As SlideRange)
            Dim numberOfSlides = _presentation.Slides.Count
            ' Only a decrease counts: 10 then 9 raises. Several slides removed between two
            ' selection changes raise once, and additions raise nothing.
            If numberOfSlides < _numberOfSlidesBefore Then
                RaiseSlideDeleted()
            End If

            ' Updated on every change, whether or not the event fired, so each comparison uses the
            ' latest count.
            _numberOfSlidesBefore = numberOfSlides
        End Sub

    End Class
End Namespace
