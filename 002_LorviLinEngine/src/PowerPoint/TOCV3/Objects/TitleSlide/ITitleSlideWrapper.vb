' Wraps a title slide and returns its footer source shapes as a dictionary keyed by the requested
' string ids.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.TOCV3.Objects.TitleSlide
Public Interface ITitleSlideWrapper
    ReadOnly Property Slide As Slide
    Function GetFooterSourceShapes(footerSourceShapeIds As List(Of String)) As Dictionary(Of String, Shape)
End Interface
End Namespace
