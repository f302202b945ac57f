' Reads the index of the slide shown in a window, returning Nothing when the view has no slide or
' access fails.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Studio.MoveOnSlides
Friend Class MoveHelper
    Public Shared Function TryGetSlideIndex(window As DocumentWindow) As Integer?
        Try
            Return DirectCast(window.View.Slide, Slide).SlideIndex
        Catch
            Return Nothing
        End Try
    End Function
End Class
End Namespace
