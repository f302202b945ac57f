' Keeps table-of-contents data consistent when slides are copied from one presentation to another.
' A TocMigrator holds the active TOC controllers of both presentations and must be used in order:
' PrepareSourceAndDestinationForCopy before pasting, then UpdateTocAfterCopyAndGetPastedSlides
' with the pasted range. The flag set in the first call tells the second whether the destination's
' sub-section divider visibility was switched and must be switched back. The second call also
' returns the pasted slides that still exist, extended with every global agenda slide when any of
' them is one.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools
Imports Microsoft.Office.Core

Namespace PowerPoint.SlideConverter.Tools
    Public Class TocMigrator

        Private ReadOnly _sourcePresTocController As TocController
        Private ReadOnly _destPresTocController As TocController
        ''' <summary>
        ''' True when source and destination disagree on SubSectionsHaveSlide. Only
        ''' PrepareSourceAndDestinationForCopy sets it.
        ''' </summary>
        Private _subSectionRepresentationDiffers As Boolean

        Public Sub New(sourcePresentation As Presentation, destinationPresentation As Presentation)
            _sourcePresTocController = TocControllerProvider.GetActiveController(sourcePresentation)
            _destPresTocController = TocControllerProvider.GetActiveController(destinationPresentation)
        End Sub

        ''' <summary>
        ''' _destPresTocController.Toc.tocOptions.SubSectionsHaveSlide will be used to compute the section of the migrated slides
        ''' </summary>
        Public Sub PrepareSourceAndDestinationForCopy()
            _sourcePresTocController.DeleteAllReminders()
            _destPresTocController.BuildTocContent(True)
            _subSectionRepresentationDiffers = _destPresTocController.Toc.tocOptions.SubSectionsHaveSlide <> _sourcePresTocController.Toc.tocOptions.SubSectionsHaveSlide

            ' While the settings differ, the destination temporarily takes the source's setting
            ' for the paste.
            If _subSectionRepresentationDiffers Then
                ' Source reminder were removed since _sourcePresTocController.DeleteAllReminders in PrepareSourceAndDestinationForCopy
                _destPresTocController.UpdateSubSectionDividersVisibility(_sourcePresTocController.Toc.tocOptions.SubSectionsHaveSlide, True)
            End If
        End Sub

        ''' <remarks>
        ''' Should be called after slides were pasted to destination presentation with paste special as shape (icons are modified to be table of content)
        ''' </remarks>
        Public Function UpdateTocAfterCopyAndGetPastedSlides(migratedSlides As SlideRange) As SlideRange
            _destPresTocController.ApplyTocLayoutsToExistingSlides()

            ' Because the two settings differ, Not the source value equals the destination's
            ' original value, so this restores it. For example, with source True and destination
            ' False, False is set back.
            If _subSectionRepresentationDiffers Then
                ' Source reminder were removed since _sourcePresTocController.DeleteAllReminders in PrepareSourceAndDestinationForCopy
                _destPresTocController.UpdateSubSectionDividersVisibility(Not _sourcePresTocController.Toc.tocOptions.SubSectionsHaveSlide, True)
            End If

            _destPresTocController.Toc.MarkForHardRefresh()
            _destPresTocController.RefreshToc(True, False, False, False)

            ' Reminders reordering

            'moved slides can have been reordered since slides are passed by groups to pastespecial
            _destPresTocController.BuildTocContent(True)

            ' Slides removed during the TOC refresh are dropped first, so the agenda check works
            ' only on slides that still exist.
            migratedSlides = RemoveDeletedSlides(migratedSlides)
            migratedSlides = AddOtherTocSlidesIfNeeded(migratedSlides)

            Return migratedSlides
        End Function

        Private Shared Function AddOtherTocSlidesIfNeeded(migratedSlides As SlideRange) As SlideRange
            Dim slides As List(Of Slide) = migratedSlides.ToList

            Dim hasGlobalAgendaToAdd As Boolean = slides.Any(Function(s) s.IsGlobalAgendaSlide)

            If Not hasGlobalAgendaToAdd Then Return migratedSlides

            Dim presentation As Presentation = CType(migratedSlides.Parent, Presentation)
            Dim presentationSlides As Slides = presentation.Slides

            For Each slide In presentationSlides.ToList
                If slide.IsGlobalAgendaSlide AndAlso Not slides.Contains(slide) Then
                    slides.Add(slide)
                End If
            Next

            ' The returned range lists the migrated slides first, followed by the added agenda
            ' slides in presentation order.
            Dim indexes() As Integer = slides.Select(Function(s) s.SlideIndex).ToArray

            Return presentationSlides.Range(indexes)
        End Function

        Private Shared Function RemoveDeletedSlides(slides As SlideRange) As SlideRange
            Dim presentation As Presentation = CType(slides.Parent, Presentation)

            Dim indexes() As Integer = slides.ToList _
                .Select(Function(slide) GetSlideIndexOrNothing(slide)) _
                .Where(Function(slideIndex) slideIndex.HasValue) _
                .Select(Function(slideIndex) slideIndex.Value) _
                .ToArray

            Return presentation.Slides.Range(indexes)
        End Function

#Region "Helpers"

        <DebuggerNonUserCode>
        Private Shared Function GetSlideIndexOrNothing(slide As Slide) As Integer?
            Try
                ' Reading SlideIndex of a slide that no longer exists throws. The catch turns that
                ' into Nothing so RemoveDeletedSlides can filter the slide out.
                Return slide.SlideIndex
            Catch
                Return Nothing
            End Try
        End Function
#End Region

    End Class
End Namespace
