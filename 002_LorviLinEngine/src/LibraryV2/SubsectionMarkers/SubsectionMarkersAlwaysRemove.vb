' Removes subsection markers from the given slides unconditionally, unlike
' SubsectionMarkersHandler, which keeps them when divider slides are present.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.SubsectionMarkers
    Friend Class SubsectionMarkersAlwaysRemove
        Implements ISubsectionMarkersRemover

        Public Sub RemoveFromSlidesIfNeeded(slides As SlideRange) Implements ISubsectionMarkersRemover.RemoveFromSlidesIfNeeded
            slides.RemoveSubsectionMarkers()
        End Sub
    End Class
End Namespace
