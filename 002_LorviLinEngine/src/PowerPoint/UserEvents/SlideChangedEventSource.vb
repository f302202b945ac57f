' Turns PowerPoint's application-wide slide selection changes into a SlideChanged event. The event
' fires only when the selected slide really differs, and it passes the slide that was left. The
' application event is hooked on the first subscriber and unhooked after the last one. Between
' notifications, the previously selected slide is kept for comparison.
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.UserEvents
    Public Class SlideChangedEventSource
        Implements ISlideChangedEventSource

        Private ReadOnly _presentation As Presentation
        Private ReadOnly _application As Application
        Private _lastSlide As Slide
        ''' <summary>
        ''' Because this is a set, a handler added twice is stored and invoked only once.
        ''' </summary>
        Private ReadOnly _eventHandlers As New HashSet(Of ISlideChangedEventSource.SlideChangedEventHandler)

        Public Sub New(presentation As Presentation, application As Application)
            _presentation = presentation
            _application = application
        End Sub

        ''' <summary>
        ''' PowerPoint's slide selection is followed only while a handler listens.
        ''' </summary>
        Public Custom Event SlideChanged As ISlideChangedEventSource.SlideChangedEventHandler Implements ISlideChangedEventSource.SlideChanged
            AddHandler(value As ISlideChangedEventSource.SlideChangedEventHandler)
                If _eventHandlers.Count = 0 Then AddHandler _application.SlideSelectionChanged, AddressOf OnSlideSelectionChanged
                _eventHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As ISlideChangedEventSource.SlideChangedEventHandler)
                _eventHandlers.Remove(value)
                If _eventHandlers.Count = 0 Then RemoveHandler _application.SlideSelectionChanged, AddressOf OnSlideSelectionChanged
            End RemoveHandler
            RaiseEvent(lastSlide As Slide)
                RaiseSlideChanged(lastSlide)
            End RaiseEvent
        End Event

        Private Sub RaiseSlideChanged(lastSlide As Slide)
            _eventHandlers.ForEach(Sub(handler) handler.Invoke(lastSlide))
        End Sub

        Private Sub OnSlideSelectionChanged(sldrange As SlideRange)
            ' SlideRange is 1-based. An empty selection gives Nothing as the active slide.
            Dim activeSlide = If(sldrange.Count > 0, sldrange(1), Nothing)
            If (Not SlideSelectionHasChanged(activeSlide)) Then
                Return
            End If

            ' Handlers receive the previous slide first, and only then is the new one stored.
            ' Moving from slide ID 256 to 257 raises with slide 256 and remembers 257.
            RaiseSlideChanged(_lastSlide)
            _lastSlide = activeSlide
        End Sub

        Private Function SlideSelectionHasChanged(activeSlide As Slide) As Boolean
            ' OrElse short-circuits, so IDs are compared only when both slides still exist. A
            ' missing slide on either side counts as a change. Reselecting ID 256 after 256 gives
            ' False.
            Return Not (activeSlide.StillExists() AndAlso _lastSlide.StillExists()) OrElse
                   (Not activeSlide.SlideID = _lastSlide.SlideID)
        End Function

    End Class
End Namespace
