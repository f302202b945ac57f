' Exposes an event that carries a referenceable slide, whether insertion is enabled, and the
' referenced object type.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common

Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface IReferenceableSlideProvider
        Event Changed(referenceableSlide As IReferenceableSlide, enableInsert As Boolean, referencedObjectType As ReferencedObjectType)
    End Interface
End Namespace
