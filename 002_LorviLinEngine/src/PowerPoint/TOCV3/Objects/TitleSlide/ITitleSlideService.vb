' Tells whether a slide is a title slide.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.TOCV3.Objects.TitleSlide
Public Interface ITitleSlideService
    Function IsTitleSlide(slide As Slide) As Boolean
End Interface
End Namespace
