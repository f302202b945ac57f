' Checks that a slide is selected and the active presentation is open and not protected, then
' returns a callback that inserts a screenshot at the current target. The target is a slide plus
' an optional anchor shape taken from the selection. It is kept in _currentTarget between calls
' and replaced only when IsSameAs reports a different presentation, slide ID or shape ID. Because
' the iterator is reused, its shift counter survives, so repeated captures to the same spot
' cascade instead of stacking. Each run of the returned function inserts the scaled bitmap through
' the shape service and positions it with the iterator's next strategy.
Imports ReadonlyPresentationException = LorviLin.Engine.PowerBi.Exceptions.ReadonlyPresentationException
Imports MissingPresentationException = LorviLin.Engine.PowerBi.Exceptions.MissingPresentationException
Imports NoSlideSelectedException = LorviLin.Engine.PowerBi.Exceptions.NoSlideSelectedException
Imports System.Drawing
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports LorviLin.Engine.PowerBiV2.Helpers
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Presentation = Microsoft.Office.Interop.PowerPoint.Presentation
Imports Slide = Microsoft.Office.Interop.PowerPoint.Slide
Imports ISlide = LorviLin.Engine.Tools.OfficeWrapper.OfficeShape.IShape
Imports Shape = Microsoft.Office.Interop.PowerPoint.Shape
Imports Application = Microsoft.Office.Interop.PowerPoint.Application

Namespace PowerBiV2.Service.PowerPoint
    Public Class CaptureService
        Implements ICaptureService(Of ISlide)

        Private ReadOnly _application As Application
        Private _currentTarget As PositionStrategyIterator
        Private ReadOnly _shapeService As IShapeService

        Public Sub New(shapeService As IShapeService, application As Application)
            _shapeService = shapeService
            _application = application
        End Sub

        ''' <summary>
        ''' The checks and the choice of target run now, when Capture is called, not when the
        ''' returned function later receives the screenshot. Each call of the returned function
        ''' advances the shared iterator once, so the second picture lands 15 points further along
        ''' than the first.
        ''' </summary>
        Public Function Capture() As Func(Of ScreenshotResult, ISlide) Implements ICaptureService(Of ISlide).Capture
            Dim targetSlide = CaptureOrReuse()
            Return Function(result)
                       Dim slide = _shapeService.InsertScaledBitmap(targetSlide.TargetSlide, result.Bitmap,
                                                                             result.ZoomFactor)
                       targetSlide.GetNextStrategy().Apply(slide)
                       Return slide
                   End Function
        End Function

        Private Function CaptureOrReuse() As PositionStrategyIterator
            EnsureSelectedSlide()
            CheckActivePresentationStatus()
            Dim newTarget = CaptureCurrentTarget()

            ' Keeping the old iterator when it matches preserves its shift count and stored shape
            ' position. Replacing it restarts the cascade at offset 0.
            If IsNothing(_currentTarget) OrElse Not newTarget.IsSameAs(_currentTarget) Then
                _currentTarget = newTarget
            End If

            Return _currentTarget
        End Function

        Private Function CaptureCurrentTarget() As PositionStrategyIterator
            Dim activeSlide As Slide = _application.GetActiveSlide
            Dim selection = _application.ActiveWindow.Selection
            Dim presentation = _application.ActivePresentation
            Dim selectionValidator = New SelectionValidator(selection)
            ' A placeholder, a single shape or a text cursor makes the first shape of the
            ' selection the anchor. Any other selection, including none, targets the slide alone.
            If (selectionValidator.IsSelectionAPlaceholder() OrElse selectionValidator.IsOneShapeSelected()) OrElse selectionValidator.IsCursorInTextBox() Then
                Try
                    ' ShapeRange is a 1-based COM collection. Any failure here is logged and
                    ' turned into InvalidSelectionException.
                    Dim target As Shape = selection.ShapeRange(1)
                    Return New PositionStrategyIterator(presentation, activeSlide, target)
                Catch ex As Exception
                    Log.Fatal("Invalid Selection", ex)
                    Throw New InvalidSelectionException
                End Try
            Else
                Return New PositionStrategyIterator(presentation, activeSlide)
            End If
        End Function

        Private Shared Sub EnsureSelectedSlide()
            ' Reads the selection from the shared Engine.PowerPoint.Application, not the injected
            ' _application. A missing list or an empty first entry (index 1, 1-based) counts as no
            ' slide selected.
            Dim activeSlides = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)
            If activeSlides Is Nothing OrElse activeSlides(1) Is Nothing Then
                Throw New NoSlideSelectedException
            End If
        End Sub

        Private Shared Sub CheckActivePresentationStatus()
            Dim activePresentation As Presentation = Engine.PowerPoint.Application.TryGetActivePresentation()
            If activePresentation Is Nothing Then
                Throw New MissingPresentationException
            End If

            ' A protected presentation is rejected before anything is inserted.
            If activePresentation.IsProtected Then
                Throw New ReadonlyPresentationException
            End If
        End Sub
    End Class


End Namespace
