' Gets Open XML as a memory stream, asynchronously for a slide range or synchronously for a single
' slide.
Namespace PowerPoint.Helpers.OpenXml
    Public Interface IOpenXmlRetriever
        Function GetOpenXml(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Task(Of IO.MemoryStream)
        Function GetOpenXml(slide As Microsoft.Office.Interop.PowerPoint.Slide) As IO.MemoryStream
    End Interface
End Namespace
