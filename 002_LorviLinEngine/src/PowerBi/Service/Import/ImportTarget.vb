' Remembers where an imported picture should go: a slide and, optionally, an anchor shape, both
' captured when the target is created. InsertBitmap puts the bitmap on that slide, or on a
' fallback slide if the original has been deleted. It then places the picture next to the anchor
' shape while the shape still exists, otherwise at the page's top-left. A shift counter grows with
' each insertion so that repeated imports through the same target are offset. The counter is reset
' when the anchor shape has been moved.
Imports System.Drawing
Imports Microsoft.Office.Interop.PowerPoint
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.PowerBi.Service.ImagePosition
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerBi.Service.Import
    Public Class ImportTarget
        Private ReadOnly _slide As Slide
        Private ReadOnly _slideIndex As Integer
        Private ReadOnly _slideId As Integer
        Private ReadOnly _shape As Shape
        Private ReadOnly _shapeId As Integer
        Private ReadOnly _presentation As Presentation
        ''' <summary>
        ''' Number of pictures already placed through this target. It is handed to the positioner to
        ''' offset the next one.
        ''' </summary>
        Private _shiftCount As Integer = 0
        ''' <summary>
        ''' Last known anchor position, compared against the live shape to detect moves.
        ''' </summary>
        Private _shapeTop As Single
        Private _shapeLeft As Single

        Public Sub New(presentation As Presentation, activeSlide As Slide, Optional selectedShape As Shape = Nothing)
            _presentation = presentation
            _slide = activeSlide
            ' Index and ID are copied now so they stay readable after the slide is deleted. The ID
            ' drives identity checks, and the index drives slide fallback.
            _slideIndex = activeSlide.SlideIndex
            _slideId = activeSlide.SlideID
            _shape = selectedShape
            If _shape IsNot Nothing Then
                ' With no shape selected, _shapeId stays 0, so two shape-less targets on the same
                ' slide compare as equal.
                _shapeId = _shape.Id
                _shapeTop = _shape.Top
                _shapeLeft = _shape.Left
            End If
        End Sub

        Public Sub InsertBitmap(bitmap As Bitmap, size As Size, tags As String)
            Dim application = Engine.PowerPoint.Application

            ' Opens a fresh undo entry so the insertion can be undone as its own step.
            application.StartNewUndoEntry()

            Dim targetSlide = GetSlideOrFallback()
            Dim service As New ShapeService(bitmap, tags, New ShapeTagService)
            Dim pictureShape As Shape = service.InsertScaledBitmap(targetSlide, size.Width, -1.0F, 0.0F, 0.0F)
            Dim positioner As ImagePositionerBase = GetPositioner(pictureShape)

            ' The count is read before it is incremented: the first picture gets 0 and the second
            ' gets 1.
            positioner.PositionImage(_shiftCount)
            _shiftCount += 1
        End Sub

        Public Function IsSameAs(otherTarget As ImportTarget) As Boolean
            ' Identity is judged by the presentation reference, slide ID and shape ID only.
            ' Position and slide index are ignored.
            Return otherTarget IsNot Nothing AndAlso _presentation Is otherTarget._presentation AndAlso _slideId = otherTarget._slideId AndAlso _shapeId = otherTarget._shapeId
        End Function

        Public Function GetPositioner(pictureShape As Shape) As ImagePositionerBase
            Dim dimensions As New Size(pictureShape.Width, pictureShape.Height)

            If _shape IsNot Nothing AndAlso IsShapeAlive(_shape) Then
                ' A moved anchor restarts the cascade at 0. ShapeHasMoved also refreshes the
                ' cached position, so each move is reported only once.
                If ShapeHasMoved() Then
                    _shiftCount = 0
                End If
                Return New ShapeImagePositioner(dimensions, pictureShape, _shape)
            End If

            Dim pageSetup = _presentation.PageSetup
            Return New TopLeftImagePositioner(dimensions, pictureShape, pageSetup)
        End Function

        Private Function ShapeHasMoved() As Boolean

            ' Movement under one point is ignored. For example, Left going from 100 to 100.5 is
            ' not a move, but 100 to 102 is.
            Dim hasMoved = Math.Abs(_shape.Left - _shapeLeft) > 1 OrElse Math.Abs(_shape.Top - _shapeTop) > 1
            _shapeTop = _shape.Top
            _shapeLeft = _shape.Left
            Return hasMoved
        End Function

        Private Function GetSlideOrFallback() As Slide

            ' Order of choice: the original slide if it is still alive, then the slide now at the
            ' same index, then the last slide. For example, if slide 3 of 5 was deleted, the new
            ' slide 3 is used; if the deck shrank to 2 slides, slide 2 is used.
            If IsSlideAlive(_slide) Then
                Return _slide
            End If

            Dim presentationSlides = GetPresentationSlides()
            Dim slideWithSameSlideIndex = presentationSlides.SingleOrDefault(Function(candidate) candidate.SlideIndex = _slideIndex)

            If slideWithSameSlideIndex IsNot Nothing Then
                Return slideWithSameSlideIndex
            End If
            Return presentationSlides.Last()
        End Function

        <DebuggerNonUserCode>
        Private Function GetPresentationSlides() As List(Of Slide)
            ' Any failure while reading the slides is reported as
            ' UnavailablePresentationException.
            Try
                Return _presentation.Slides.ToList()
            Catch ex As Exception
                Throw New UnavailablePresentationException()
            End Try
        End Function

        <DebuggerNonUserCode>
        Private Shared Function IsSlideAlive(s As Slide) As Boolean
            Try
                ' Reading a property of a deleted COM object throws, so this read serves only as a
                ' liveness probe. DebuggerNonUserCode keeps the debugger from stepping into these
                ' expected failures.
                Dim t = s.Comments
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        <DebuggerNonUserCode>
        Private Shared Function IsShapeAlive(s As Shape) As Boolean
            Try
                ' Same probe as IsSlideAlive, applied to a shape through its Type property.
                Dim t = s.Type
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class

End Namespace
