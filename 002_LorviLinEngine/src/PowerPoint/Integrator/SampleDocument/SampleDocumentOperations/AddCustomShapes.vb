' Fills a sample presentation with one example shape for each style in the shape-style repository,
' laid out in rows on title-only slides that are added as space runs out. ExecuteAsync hands the
' work to the dispatcher and returns a completed task at once, so the returned task does not track
' the dispatched work. The nested cursor holds the current slide, a left/top position and the
' tallest height in the current row. It calls the CreateSlide callback for a fresh slide when a
' shape would pass the bottom margin.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations
Public Class AddCustomShapes
    Implements ISampleDocumentOperation


    Private ReadOnly _titleOnlyLayout As CustomLayout
    Private ReadOnly _shapeStyleRepository As IShapeStyleRepository

    Sub New(titleOnlyLayout As CustomLayout, shapeStyleRepository As IShapeStyleRepository)
        Me._titleOnlyLayout = titleOnlyLayout
        Me._shapeStyleRepository = shapeStyleRepository
    End Sub

    Public Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        dispatcher.Dispatch(Sub() Me.AddShapes(newPresentation))
        Return TaskExtensions2.CompletedTask
    End Function

    Private Sub AddShapes(presentation As Presentation)
        Dim currentSlide = CreateSlide(presentation)
        ' The lambda lets the cursor add overflow slides with the same title and info boxes
        ' without holding the presentation itself.
        Dim shapeCursor = New Cursor(currentSlide, Function() CreateSlide(presentation))
        For Each style In _shapeStyleRepository.GetStyles()
            shapeCursor.InsertShape(style)
        Next
    End Sub

    Private Function CreateSlide(presentation As Presentation) As Slide
        Dim slides = presentation.Slides

        Dim sldCount = slides.Count
        Dim slide As Slide = slides.AddSlide(sldCount + 1, _titleOnlyLayout)
        slide.SetTitle(Messages.Instance.SampleDocumentPPT.LorviLinShapes, PpParagraphAlignment.ppAlignLeft)

        Dim yPos As Integer = SampleDocumentCreator.CreateCheckInfoTextBox(slide, Messages.Instance.SampleDocumentPPT.LorviLinShapesSlideCheckInfo, 0)
        SampleDocumentCreator.CreateCommentInfoTextBox(slide, yPos + 10)

        Return slide
    End Function


    ''' <summary>
    ''' Shapes are placed left to right within a row. A row's height is that of its tallest shape,
    ''' and the next row starts that height plus 40 points lower, back at left 40.
    ''' </summary>
    Private Class Cursor
        Private Const HorizontalSpacingBetweenShapes As Single = 35.0!
        Private Const VerticalSpacingBetweenShapes As Single = 40.0!
        Private Const MarginTop As Single = 100.0!
        Private Const MarginLeft As Single = 40.0!
        Private Const MarginRight As Single = 40.0!
        Private Const MarginBottom As Single = 40.0!

        Private _currentSlide As Slide
        Private ReadOnly _createSlide As Func(Of Slide)

        Private Shared ReadOnly Property SlideWidth As Single
            Get
                Return Engine.PowerPoint.Application.ActivePresentation.PageSetup.SlideWidth
            End Get
        End Property

        Private Shared ReadOnly Property SlideHeight As Single
            Get
                Return Engine.PowerPoint.Application.ActivePresentation.PageSetup.SlideHeight
            End Get
        End Property

        Private _currentLineHeight As Single
        Private _leftPosition As Single
        Private _topPosition As Single

        Public Sub New(currentSlide As Slide, createSlide As Func(Of Slide))
            Me._currentSlide = currentSlide
            Me._createSlide = createSlide
            MoveCursorToBeginningOfSlide()
        End Sub

        Public Sub InsertShape(shapeStyle As IShapeStyle)
            ' The shape is inserted first so that its real width and height can be measured, and
            ' it is positioned only afterwards.
            Dim insertedShape As Shape = shapeStyle.InsertStyleExample(_currentSlide)
            If Not FitsIntoCurrentLine(insertedShape) Then
                MoveToNewLine()
            End If

            ' True when the shape's bottom plus the 40-point bottom margin would pass the slide
            ' height; e.g. slide height 540, top 290, shape height 250: 250 + 290 + 40 = 580 >
            ' 540, so a new slide is started.
            If FitsIntoCurrentSlide(insertedShape) Then
                MoveCursorToNewSlide()
                ' The measured shape still sits on the old slide, so it is deleted and inserted
                ' again on the new one. The cursor is already back at left 40, top 100, so the
                ' line check is not repeated.
                insertedShape = MoveShapeToNewSlide(shapeStyle, insertedShape)
            End If

            MoveShapeToCursor(insertedShape)
            ' Left advances by the shape's width plus 35, so the next fit test already includes
            ' the spacing.
            MoveCursorToShapeEnd(insertedShape)
        End Sub

        Private Function MoveShapeToNewSlide(shapeStyle As IShapeStyle, insertedShape As Shape) As Shape
            insertedShape.Delete()
            insertedShape = shapeStyle.InsertStyleExample(_currentSlide)
            Return insertedShape
        End Function

        Private Sub MoveCursorToNewSlide()
            _currentSlide = _createSlide.Invoke()
            MoveCursorToBeginningOfSlide()
        End Sub

        Private Sub MoveCursorToBeginningOfSlide()
            _currentLineHeight = 0
            _leftPosition = MarginLeft
            _topPosition = MarginTop
        End Sub

        Private Sub MoveCursorToShapeEnd(insertedShape As Shape)
            _leftPosition += insertedShape.Width + HorizontalSpacingBetweenShapes
            _currentLineHeight = Math.Max(_currentLineHeight, insertedShape.Height)
        End Sub

        Private Sub MoveShapeToCursor(insertedShape As Shape)
            insertedShape.Left = _leftPosition
            insertedShape.Top = _topPosition
        End Sub

        Private Sub MoveToNewLine()
            _leftPosition = MarginLeft
            _topPosition += _currentLineHeight + VerticalSpacingBetweenShapes
            _currentLineHeight = 0
        End Sub

        Private Function FitsIntoCurrentLine(insertedShape As Shape) As Boolean
            ' The comparison is strict and includes the 40-point right margin; e.g. slide width
            ' 720, left 400, shape width 300: 300 + 400 + 40 = 740 is not below 720, so the shape
            ' wraps to a new row.
            Return insertedShape.Width + _leftPosition + MarginRight < SlideWidth
        End Function

        Private Function FitsIntoCurrentSlide(insertedShape As Shape) As Boolean
            Return insertedShape.Height + _topPosition + MarginBottom > SlideHeight
        End Function
    End Class
End Class
End Namespace
