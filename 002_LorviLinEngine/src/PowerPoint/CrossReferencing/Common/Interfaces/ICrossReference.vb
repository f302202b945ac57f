' Cross reference to a slide by id and guid, with a format, its text and the index of its parent
' slide. It can be marked invalid or updated from a referenceable slide.
Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface ICrossReference
        Property ReferencedSlideID As Integer
        Property ReferencedSlideGuid As Guid
        Property Format As CrossReferenceFormat
        ReadOnly Property Text As String
        ReadOnly Property ParentSlideIndex As Integer
        Sub MarkAsInvalid()
        Sub Update(referenceableSlide As IReferenceableSlide)
    End Interface
End Namespace
