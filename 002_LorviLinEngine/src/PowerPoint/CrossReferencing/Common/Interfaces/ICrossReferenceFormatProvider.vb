' Exposes an event that carries a changed cross-reference format.
Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface ICrossReferenceFormatProvider
        Event Changed(format As CrossReferenceFormat)
    End Interface
End Namespace
