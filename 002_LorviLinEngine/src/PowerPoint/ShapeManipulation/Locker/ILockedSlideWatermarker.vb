' Removes locked-slide watermarks from a presentation that is passed as a whole.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.Locker
Public Interface ILockedSlideWatermarker
    Sub RemovePresentationWatermarks(presentation As Presentation)
End Interface
End Namespace
