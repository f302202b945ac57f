Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.Extensions
    Public Module PptSlideExtensionsForAgenda


        ''' <summary>
        ''' Try to get the subsection marker in this slide. The subsection marker can be positioned wherever the
        ''' user wants, on each slide, this method checks if the slide has one.
        ''' </summary>
        ''' <param name="slide">the slide to check.</param>
        ''' <returns>Shape for subsection marker if it exists, otherwise Nothing</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function TryGetSubsectionMarker(slide As Slide) As Shape
            ' Any exception while listing or reading the shapes is swallowed and reported as no
            ' marker, so callers can't tell a failure from an unmarked slide.
            Try
                Return slide.ShapeList _
                    .FirstOrDefault(Function(shape As Shape)
                                        ' Matched by exact shape name; when several shapes share
                                        ' it, only the first is returned.
                                        Return shape.Name = "LorviLin SubSection Marker"
                                    End Function)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Removes the subsection marker if exits on this slide.
        ''' Doesn't do anything otherwise.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub RemoveSubsectionMarker(slide As Slide)
            ' At most one marker is removed per call; a second shape with the same name stays on
            ' the slide.
            Dim subsectionMarkerShape As Shape = slide.TryGetSubsectionMarker()
            If subsectionMarkerShape IsNot Nothing Then
                Log.Debug("Deleting subsection marker")
                subsectionMarkerShape.Delete()
            End If
        End Sub

        ''' <summary>
        ''' Indicates whether the slide is a section divider.
        ''' </summary>
        ''' <param name="slide">The slide object.</param>
        ''' <returns>True if the slide is a section divider; otherwise, false.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsSectionDivider(slide As Slide) As Boolean
            ' The three divider and agenda checks differ only by tag key; a slide may carry more
            ' than one.
            Return PowerpointToolbox.TagKeys.SlideTags.SlideHasTag(slide, "SECTION")
        End Function

        ''' <summary>
        ''' Indicates whether the slide is a subsection divider.
        ''' </summary>
        ''' <param name="slide">The slide object.</param>
        ''' <returns>True if the slide is a subsection divider; otherwise, false.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsSubsectionDivider(slide As Slide) As Boolean
            Return PowerpointToolbox.TagKeys.SlideTags.SlideHasTag(slide, "SUBSECTION")
        End Function

        ''' <summary>
        ''' Indicates whether the slide contains the agenda's tag.
        ''' </summary>
        ''' <param name="slide">The slide object.</param>
        ''' <returns>True if the slide contains the agenda's tag; otherwise, false.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsGlobalAgendaSlide(slide As Slide) As Boolean
            Return PowerpointToolbox.TagKeys.SlideTags.SlideHasTag(slide, "TOCSLIDE")
        End Function

        ''' <summary>
        ''' Indicates whether the slide contains the agenda's tag or if it's a section or subsection divider.
        ''' </summary>
        ''' <param name="slide">The slide object.</param>
        ''' <returns>True if the slide contains the agenda's tag or it's a section or subsection divider; otherwise, false.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsAgendaSlideOrSectionOrSubsectionDivider(slide As Slide) As Boolean
            ' OrElse stops at the first matching tag; the order changes cost, never the result.
            Return slide.IsSectionDivider OrElse slide.IsSubsectionDivider OrElse slide.IsGlobalAgendaSlide
        End Function

    End Module

End Namespace
