' A stored slide, marked for JSON in the library cache. It carries a slide id, linked library
' slide information and a lock flag, and can look up its matching slide within a presentation.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Storage.PowerPoint.Slide

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredSlide
        Inherits IStoredItem

        Property SlideID As Integer
        Property LinkedSlideInformation As LibrarySlideInfo
        Property IsLocked As Boolean
        Function GetSlide(presentation As Presentation) As Microsoft.Office.Interop.PowerPoint.Slide

    End Interface

End Namespace
