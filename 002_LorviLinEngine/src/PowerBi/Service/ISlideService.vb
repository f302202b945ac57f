' Returns the slide that is active in PowerPoint.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service
    Public Interface ISlideService
        Function GetActiveSlide() As Slide
    End Interface
End Namespace
