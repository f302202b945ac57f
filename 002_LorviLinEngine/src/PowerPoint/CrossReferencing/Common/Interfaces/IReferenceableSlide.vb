' Slide that can be referenced, with its guid, slide id, name, section number as text, and slide
' number.
Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface IReferenceableSlide
        Property Guid As Guid
        ReadOnly Property SlideID As Integer
        ReadOnly Property Name As String
        ReadOnly Property SectionNumber As String
        ReadOnly Property SlideNumber As Integer
    End Interface
End Namespace
