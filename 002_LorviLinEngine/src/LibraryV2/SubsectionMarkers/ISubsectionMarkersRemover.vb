' One operation on a PowerPoint SlideRange that removes subsection markers if needed.
Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.SubsectionMarkers
    Friend Interface ISubsectionMarkersRemover
        Sub RemoveFromSlidesIfNeeded(slides As SlideRange)
    End Interface
End Namespace
