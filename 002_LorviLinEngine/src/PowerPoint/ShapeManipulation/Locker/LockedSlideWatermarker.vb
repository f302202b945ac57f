' Removes the watermark shape from each locked slide of a presentation, matching it by a fixed
' name without regard to case. Presentations without a window are skipped.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.Locker
    Public Class LockedSlideWatermarker
        Implements ILockedSlideWatermarker

        Public Const LorvilinLockedSlideWatermarkName = "LORVILIN_LOCKED_SLIDE_WATERMARK"

        Public Sub RemovePresentationWatermarks(presentation As Presentation) Implements ILockedSlideWatermarker.RemovePresentationWatermarks
            If presentation.IsWindowless() Then
                Return
            End If

            For Each slide As Slide In presentation.Slides
                If slide.IsLocked() Then
                    Unmark(slide)
                End If
            Next
        End Sub

        Public Shared Function IsLockedSlideWatermark(shape As Shape) As Boolean
            Return String.Equals(shape.TryGetName, LorvilinLockedSlideWatermarkName, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Sub Unmark(slide As Slide)
            ' Expects at most one watermark per slide: with none, the slide is left unchanged,
            ' while two or more make SingleOrDefault throw.
            slide.Shapes.ToList.SingleOrDefault(AddressOf IsLockedSlideWatermark)?.Delete()
        End Sub
    End Class
End Namespace
