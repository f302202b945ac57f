' A stored PowerPoint shape, marked for JSON in the library cache and located by slide and shape
' ids. GetSlide finds the slide in a presentation, and GetShape then finds the shape on that
' slide.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Storage.PowerPoint.Shape

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IPowerpointStoredShape
        Inherits IStoredItem

        Property ShapeID As Integer
        Property SlideID As Integer

        Function GetShape(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Microsoft.Office.Interop.PowerPoint.Shape
        Function GetSlide(presentation As Presentation) As Microsoft.Office.Interop.PowerPoint.Slide

    End Interface

End Namespace
