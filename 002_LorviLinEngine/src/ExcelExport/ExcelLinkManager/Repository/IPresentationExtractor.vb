' Declares reading a presentation's slides, and then the links found in a given list of slides.
Imports Microsoft.Office.Interop

Namespace ExcelExport.ExcelLinkManager.Repository
Public Interface IPresentationExtractor

    Function GetSlides() As List(Of MsPowerPoint.Slide)
    Function GetLinksInSlides(slide As List(Of MsPowerPoint.Slide)) As List(Of LinkWithAssociatedSlide)

End Interface
End Namespace
