' Builds import targets from PowerPoint's active slide and current selection. It keeps the last
' target it returned. When a new capture points to the same presentation, slide and shape, the old
' object is returned instead, so its shift counter carries over and repeated imports cascade
' rather than stack.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerBi.Exceptions
Imports InvalidSelectionException = LorviLin.Engine.PowerBi.Exceptions.InvalidSelectionException
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Logging

Namespace PowerBi.Service.Import
    Public Class ImportTargetFactory

        Private ReadOnly _slideService As ISlideService
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        ''' <summary>
        ''' Target handed out by the previous call. It lives as long as this factory instance.
        ''' </summary>
        Private _previousTarget As ImportTarget

        Public Sub New(slideService As ISlideService, application As Microsoft.Office.Interop.PowerPoint.Application)
            _slideService = slideService
            _application = application
        End Sub

        Public Function CaptureOrReuse() As ImportTarget
            Dim target = Capture()
            ' For example, two imports with the same shape selected return the same object, so the
            ' second picture is placed with shift 1.
            If IsNothing(_previousTarget) OrElse Not target.IsSameAs(_previousTarget) Then
                _previousTarget = target
            End If
            Return _previousTarget
        End Function

        Private Function Capture() As ImportTarget
            Dim activeSlide = _slideService.GetActiveSlide()
            Dim currentSelection = _application.ActiveWindow.Selection
            Dim activePresentation = _application.ActivePresentation

            Dim validator = New SelectionValidator(currentSelection)
            ' Only a placeholder, a single selected shape or a text cursor makes the target anchor
            ' to a shape. Any other selection targets the slide alone.
            If validator.IsSelectionAPlaceholder() OrElse validator.IsOneShapeSelected() OrElse validator.IsCursorInTextBox() Then

                Try
                    ' ShapeRange is 1-based, so this takes the first selected shape. Any failure
                    ' here is logged and rethrown as InvalidSelectionException.
                    Dim selectedShape = currentSelection.ShapeRange(1)
                    Return New ImportTarget(activePresentation, activeSlide, selectedShape)
                Catch ex As Exception
                    Log.Fatal("Invalid Selection", ex)
                    Throw New InvalidSelectionException()
                End Try
            End If

            Return New ImportTarget(activePresentation, activeSlide)
        End Function

    End Class

End Namespace
