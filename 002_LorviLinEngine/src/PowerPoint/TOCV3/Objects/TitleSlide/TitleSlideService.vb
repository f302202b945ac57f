Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Objects.TitleSlide
''' <summary>
''' Tells whether a slide is the title slide of its presentation, comparing by SlideID.
''' </summary>
Public Class TitleSlideService
    Implements ITitleSlideService

    Public Function IsTitleSlide(slide As Slide) As Boolean Implements ITitleSlideService.IsTitleSlide
        Dim titleSlide = slide.TryGetParentPresentation()?.GetTitleSlide
        Return titleSlide IsNot Nothing AndAlso titleSlide.SlideID = slide.SlideID
    End Function
End Class
End Namespace
