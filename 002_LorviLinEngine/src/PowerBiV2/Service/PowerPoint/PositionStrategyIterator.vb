' Remembers an insertion target (a presentation, a slide and an optional shape) and hands out a
' positioning strategy for each successive picture, pushed 15 points further each time. The
' constructor snapshots the slide index, slide ID, shape ID and shape position, so the target can
' still be compared or recovered after the COM objects are deleted. GetNextStrategy picks a
' placeholder, shape or top-left strategy depending on whether the shape still exists and what
' type it is, then increments the counter. TargetSlide falls back to another slide when the
' original one has gone.
Imports UnavailablePresentationException = LorviLin.Engine.PowerBi.Exceptions.UnavailablePresentationException
Imports System.Drawing
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports Slide = Microsoft.Office.Interop.PowerPoint.Slide
Imports Shape = Microsoft.Office.Interop.PowerPoint.Shape
Imports Presentation = Microsoft.Office.Interop.PowerPoint.Presentation
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.Tools.Extensions


Namespace PowerBiV2.Service.PowerPoint
    Public Class PositionStrategyIterator
        ''' <summary>
        ''' Offset added per earlier picture: the third picture for the same target gets 2 * 15 = 30
        ''' points.
        ''' </summary>
        Const ShiftOffset As Integer = 15

        ReadOnly _slide As Slide
        ReadOnly _slideIndex As Integer
        ReadOnly _slideId As Integer
        ReadOnly _shape As Shape
        ''' <summary>
        ''' Stays 0 when there is no shape, so two slide-only targets on the same slide compare as
        ''' the same.
        ''' </summary>
        ReadOnly _shapeId As Integer
        ReadOnly _presentation As Presentation

        Private _shiftCount As Integer = 0
        Private _shapeTop As Single
        Private _shapeLeft As Single

        Public Sub New(presentation As Presentation, activeSlide As Slide, Optional selectedShape As Shape = Nothing)
            _presentation = presentation
            _slide = activeSlide
            _slideIndex = activeSlide.SlideIndex
            _slideId = activeSlide.SlideID
            _shape = selectedShape
            If _shape IsNot Nothing Then

                _shapeId = _shape.Id
                _shapeTop = _shape.Top
                _shapeLeft = _shape.Left
            End If
        End Sub

        Public ReadOnly Property TargetSlide As Slide
            Get
                Return GetSlideOrFallback()
            End Get
        End Property

        ''' <summary>
        ''' The presentation is compared by reference, while the slide and shape are compared by
        ''' their stored IDs.
        ''' </summary>
        Friend Function IsSameAs(otherTarget As PositionStrategyIterator) As Boolean
            Return otherTarget IsNot Nothing AndAlso
                   _presentation Is otherTarget._presentation AndAlso
                   _slideId = otherTarget._slideId AndAlso
                   _shapeId = otherTarget._shapeId
        End Function

        Public Function GetNextStrategy() As IPositionStrategy
            Dim strategy = GetStrategy()
            ' The counter is incremented after the strategy is built, so the first picture gets
            ' offset 0.
            _shiftCount += 1
            Return strategy
        End Function

        Private Function GetStrategy() As IPositionStrategy
            If _shape IsNot Nothing AndAlso
               IsShapeAlive(_shape) Then
                ' A moved anchor restarts the cascade, so the next picture sits exactly on the
                ' shape's new position.
                If ShapeHasMoved() Then
                    _shiftCount = 0
                End If

                If _shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                    Return New TargetPlaceholderStrategy(New RectangleF(_shape.Left, _shape.Top, _shape.Width, _shape.Height),
                                                         _shiftCount * ShiftOffset)
                Else
                    Return New TargetShapeStrategy(New PointF(_shape.Left, _shape.Top), _shiftCount * ShiftOffset)
                End If
            End If

            ' Reached when there was never a shape or it has been deleted; placement then depends
            ' only on the slide size.
            Dim pageSetup As Microsoft.Office.Interop.PowerPoint.PageSetup = _presentation.PageSetup
            Return New TopLeftStrategy(pageSetup, _shiftCount * ShiftOffset)
        End Function

        Private Function ShapeHasMoved() As Boolean
            ' Counts as moved only when both Left and Top differ by more than 1 point. For
            ' example, a shift of 50 to the left with Top unchanged gives False. The snapshot is
            ' refreshed on every call, so the next check compares against the latest position.
            Dim result = (Math.Abs(_shape.Left - _shapeLeft) > 1) AndAlso (Math.Abs(_shape.Top - _shapeTop) > 1)
            _shapeTop = _shape.Top
            _shapeLeft = _shape.Left
            Return result
        End Function

        Private Function GetSlideOrFallback() As Slide
            Dim result As Slide
            ' If the original slide was deleted, the slide now at the same index is used, else the
            ' last slide. For example, deleting slide 5 of 5 leaves no index 5, so slide 4 is
            ' returned.
            If IsSlideAlive(_slide) Then
                result = _slide
            Else
                Dim presentationSlides = GetPresentationSlides()
                result = presentationSlides.SingleOrDefault(
                    Function(slide) slide.SlideIndex = _slideIndex)

                If result Is Nothing Then
                    result = presentationSlides.Last

                End If

            End If

            Return result
        End Function


        <DebuggerNonUserCode>
        Private Function GetPresentationSlides() As List(Of Slide)
            Dim result As List(Of Slide)
            Try
                ' Any COM failure while listing slides is reported as
                ' UnavailablePresentationException.
                result = _presentation.Slides.ToList()
            Catch ex As Exception
                Throw New UnavailablePresentationException
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Reading any property of a deleted COM object throws, so a throwing read means the object
        ''' is gone. DebuggerNonUserCode keeps the debugger from stopping on these expected
        ''' exceptions.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Function IsSlideAlive(s As Slide) As Boolean
            Try
                Dim u = s.Comments
            Catch
                Return False
            End Try

            Return True
        End Function

        <DebuggerNonUserCode>
        Private Shared Function IsShapeAlive(s As Shape) As Boolean
            Try
                Dim u = s.Type
            Catch
                Return False
            End Try

            Return True
        End Function
    End Class
End Namespace
