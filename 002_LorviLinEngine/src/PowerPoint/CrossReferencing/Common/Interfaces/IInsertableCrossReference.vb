' Cross reference ready for insertion: its text, the referenced slide and the format.
Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface IInsertableCrossReference
        ReadOnly Property Text As String
        ReadOnly Property ReferenceableSlide As IReferenceableSlide
        ReadOnly Property Format As CrossReferenceFormat
    End Interface
End Namespace
