' Repeats an earlier migration of slides from one open presentation into another, replacing the
' result of the previous run. The constructor reads the previous report. It finds the source
' presentation among those open in a window, keeps the source slides whose IDs the report lists,
' and remembers the destination slide IDs. ReRun checks the view and the source slides before
' changing anything. It then moves the selection next to the old results, deletes them, and
' migrates the source slides again with a fresh operation sequence. Finally it stores the new
' slide IDs, so the next ReRun replaces exactly those slides.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.Converters.DifferentPresentations
Public Class SlideConverterReRunner
    Implements ISlideConverterReRunner

    Private ReadOnly _sourceSlides As List(Of Slide)
    Private ReadOnly _targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    ''' <summary>
    ''' Not ReadOnly because each ReRun replaces it with the IDs of the slides it just created.
    ''' </summary>
    Private _lastMigrationSlidesIDs As Integer()
    Private ReadOnly _migrationOperationSequenceProvider As IMigrationOperationSequenceProvider
    Private ReadOnly _slideConverterFactory As ISlideConverterFactory

    Public Sub New(targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation, previousMigrationBetweenPresentationsReport As MigrationBetweenPresentationsReport, migrationOperationSequenceProvider As IMigrationOperationSequenceProvider, slideConverterFactory As ISlideConverterFactory)
        _targetPresentation = targetPresentation
        _migrationOperationSequenceProvider = migrationOperationSequenceProvider
        _lastMigrationSlidesIDs = previousMigrationBetweenPresentationsReport.DestinationSlidesID
        _slideConverterFactory = slideConverterFactory
        Dim sourcePresentation As Microsoft.Office.Interop.PowerPoint.Presentation = FindPresentationOrThrow(targetPresentation.Application, previousMigrationBetweenPresentationsReport.SourceFullName)

        Dim sourceSlides As Slides = sourcePresentation.Slides
        ' Where over the Slides list keeps presentation order, not the order of IDs in the report.
        _sourceSlides = sourceSlides.ToList().Where(Function(slide) previousMigrationBetweenPresentationsReport.SourceSlidesID.Contains(slide.SlideID)).ToList()
    End Sub

    Private Shared Function FindPresentationOrThrow(application As Application, fullName As String) As Microsoft.Office.Interop.PowerPoint.Presentation
        Dim openedPresentations = application.PresentationsWithWindow(True)
        ' First throws when no open presentation's FullName matches, so construction fails if the
        ' source is closed.
        Dim foundPresentation = openedPresentations.First(Function(pres) pres.FullName = fullName)
        Return foundPresentation
    End Function

    Public Sub ReRun() Implements ISlideConverterReRunner.ReRun
        Dim activeWindow As DocumentWindow = _targetPresentation.TryGetActiveWindow()
        If activeWindow Is Nothing Then
            Throw New ImpossibleActionMessageException(Messages.PowerPoint.WrongPptView)
        End If

        ' Checked before any deletion, so a missing source slide leaves the target presentation
        ' unchanged.
        If OneSourceSlideWasDeleted() Then
            Throw New ImpossibleActionMessageException(Messages.PowerPoint.SlideConverter.OneSourceSlideWasDeleted)
        End If

        Dim converter As SlideConverter = _slideConverterFactory.GetSlideConverter(True)
        ' The selection is moved off the old result slides before they are deleted.
        AdjustSelection(_targetPresentation, _lastMigrationSlidesIDs)
        SlideDeleter.DeleteAndSelectPreviousIndex(_targetPresentation, _lastMigrationSlidesIDs)
        Dim resultSlides As IList(Of Slide) = converter.Migrate(_sourceSlides, _targetPresentation, _migrationOperationSequenceProvider.GetMigrationOperationSequence())

        If resultSlides Is Nothing Then
            Throw New ErrorMessageException(Messages.PowerPoint.SlideConverter.MigrationFailed)
        End If
        ' This runs while _lastMigrationSlidesIDs still holds the previous run's IDs, and
        ' SelectSlidesByID does nothing if none of them remain.
        If SlideLocker.HasLockedSlides(resultSlides) Then
            SlideConverterHelper.SelectSlidesByID(_targetPresentation, _lastMigrationSlidesIDs)
        End If
        ' Stored so the next ReRun deletes these slides instead of the earlier ones.
        _lastMigrationSlidesIDs = resultSlides.Select(Function(slide) slide.SlideID).ToArray
    End Sub

    Private Shared Sub AdjustSelection(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, slideIDs As IEnumerable(Of Integer))
        Dim slides As Slides = presentation.Slides
        Dim selectedSlides As List(Of Slide) = slides.ToList.Where(Function(slide) slideIDs.Contains(slide.SlideID)).ToList
        Dim slidesIndexes As Integer() = selectedSlides.GetIndexes()
        If Not slidesIndexes.Any Then
            Exit Sub
        End If

        Dim minSlideIndex As Integer = slidesIndexes.Min()
        ' Selects the slide just before the first old result. Results at indexes 4 and 5 select 3,
        ' while a result at index 1 selects 1.
        Dim newSelectionIndex As Integer = If(minSlideIndex > 1, minSlideIndex - 1, minSlideIndex)
        Dim windows As DocumentWindows = presentation.Windows
        ' The presentation's first document window is used for the selection.
        Dim windowsList As DocumentWindow = windows(1)

        Dim slideRange As SlideRange = slides.Range(New Integer() {newSelectionIndex})
        ToolsPpt.TrySelectSlides(slideRange, windowsList)
    End Sub

    Private Function OneSourceSlideWasDeleted() As Boolean
        Try
            ' Reading Name on a slide that no longer exists throws. Any exception from the loop is
            ' caught and reported as a deleted source slide.
            For Each slide As Slide In _sourceSlides
                Dim slideName = slide.Name
            Next
            Return False
        Catch
            Return True
        End Try
    End Function
End Class
End Namespace
