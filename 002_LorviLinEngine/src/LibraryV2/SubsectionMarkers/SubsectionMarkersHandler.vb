Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.SubsectionMarkers
    Friend Class SubsectionMarkersHandler
        Implements ISubsectionMarkersRemover

        ''' <summary>
        ''' Remove the subsections markers unless the deck contains divider slides
        ''' </summary>
        Public Sub RemoveFromSlidesIfNeeded(slides As SlideRange) Implements ISubsectionMarkersRemover.RemoveFromSlidesIfNeeded
            ' A single section or subsection divider anywhere in the range keeps the markers on
            ' every slide in it.
            If Not IncludesDividerSlides(slides) Then
                slides.RemoveSubsectionMarkers()
            End If
        End Sub

        ''' <summary>
        ''' Check if there is a divider slide in the list of slide
        ''' </summary>
        Private Shared Function IncludesDividerSlides(slides As SlideRange) As Boolean
            Dim listOfSlides As List(Of Slide) = slides.ToList()
            ' An empty range has no dividers, so the removal path runs.
            Return listOfSlides.Any(Function(slide) slide.IsSectionDivider() OrElse slide.IsSubsectionDivider())
        End Function

        ''' <summary>
        ''' Order matters here: clearing the markers first leaves only the replaced slide's marker
        ''' on the new slides.
        ''' </summary>
        Public Shared Async Function RetainLinkedDeckSubsectionMarkersAsync(newSlides As SlideRange, slideToBeReplaced As Slide) As Task
            'Remove any markers that are not a target in the replaced slide
            newSlides.RemoveSubsectionMarkers()

            Dim subsectionIcon As Shape = slideToBeReplaced.TryGetSubsectionMarker()
            ' When the replaced slide has no marker, the new slides end up with none.
            If subsectionIcon IsNot Nothing Then
                Log.Debug("Replacing subsection markers by original one")
                For Each newSlide In newSlides.ToList()
                    ' Each copy is awaited before the next slide is handled.
                    Await subsectionIcon.CopyPasteFunctionToShapesAsync(newSlide.Shapes)
                Next
            End If
        End Function
    End Class
End Namespace
