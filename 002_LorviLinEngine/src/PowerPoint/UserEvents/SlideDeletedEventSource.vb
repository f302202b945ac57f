Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.UserEvents
    Public Class SlideDeletedEventSource
        Implements ISlideDeletedEventSource

        Private ReadOnly _presentation As Presentation
        Private ReadOnly _application As Application
        Private _numberOfSlidesBefore As Integer
        Private ReadOnly _eventHandlers As New HashSet(Of ISlideDeletedEventSource.SlideDeletedEventHandler)

        Public Sub New(presentation As Presentation, application As Application)
            _presentation = presentation
            _application = application
        End Sub

        Private Sub RaiseSlideDeleted()
            _eventHandlers.ForEach(Sub(handler) handler.Invoke())
        End Sub

        ''' <summary>
        ''' A deletion is inferred when the slide count drops between two selection changes. Going
        ''' from 10 to 7 slides raises a single event. The counter starts at 0, so the first call
        ''' never raises.
        ''' </summary>
        Private Sub OnSlideSelectionChanged(sldrange As SlideRange)
            Dim numberOfSlides = _presentation.Slides.Count
            If numberOfSlides < _numberOfSlidesBefore Then
                RaiseSlideDeleted()
            End If

            _numberOfSlidesBefore = numberOfSlides
        End Sub

    End Class
End Namespace
