Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces

Namespace PowerPoint.CrossReferencing.Common
    Public Module CrossReferenceExtensions
        ''' <summary>
        ''' A cross-reference points to the slide holding its Guid; one without a Guid points to
        ''' the slide of its slide ID. A void one points nowhere.
        ''' </summary>
        <Extension>
        Public Function CorrespondsTo(crossReference As ICrossReference, referenceableSlide As IReferenceableSlide) As Boolean
            If crossReference.ReferencedSlideGuid <> Guid.Empty Then Return crossReference.ReferencedSlideGuid = referenceableSlide.Guid
            Return crossReference.ReferencedSlideID <> 0 AndAlso crossReference.ReferencedSlideID = referenceableSlide.SlideID
        End Function
    End Module
End Namespace
