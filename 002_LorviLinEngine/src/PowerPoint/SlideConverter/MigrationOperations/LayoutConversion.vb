' Reassigns the pasted slides to layouts that already existed in the target presentation, then
' removes the layouts the paste brought in. The constructor snapshots the target's layouts, so it
' must run before the paste. ExecuteAsync runs after the paste, and the difference between the two
' snapshots gives the added layouts. It pairs source slides in slide order with pasted slides by
' position, picks a new layout for each non-divider slide and adjusts shapes on every slide.
' Finally it tries to delete the added layouts. Layout choice first checks the preference
' repository, then falls back to the matching strategy and records its answer.
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Contracts
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language

Namespace PowerPoint.SlideConverter.MigrationOperations

  Public Class LayoutConversion
      Implements IMigrationOperation

      Private ReadOnly _targetPresentation As PPT.Presentation
      ''' <summary>
      ''' If this snapshot were taken after the paste, it would already hold the pasted layouts, the
      ''' difference would be empty, and nothing would be excluded or deleted.
      ''' </summary>
      Private ReadOnly _preMigrationLayouts As List(Of PPT.CustomLayout)
      Private ReadOnly _sourceSlideRange As PPT.SlideRange
      Private ReadOnly _layoutMatchingStrategy As Models.ILayoutMatchingStrategy
      Private ReadOnly _layoutConversionPreferenceRepository As Models.ILayoutConversionPreferenceRepository
      ''' <summary>
      ''' Filled in ExecuteAsync before any slide is adjusted, because GetmatchingLayoutAsync
      ''' excludes these layouts from its candidates so no slide is moved onto a layout that is then
      ''' deleted.
      ''' </summary>
      Private _addedLayouts As List(Of PPT.CustomLayout)

      Public ReadOnly Property OperationName As String = Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.CopyingSlides Implements IMigrationOperation.OperationName

      Public Sub New(sourceSlideRange As PPT.SlideRange, targetPresentation As PPT.Presentation, layoutConversionPreferenceRepository As Models.ILayoutConversionPreferenceRepository, layoutMatchingStrategy As Models.ILayoutMatchingStrategy)
          _targetPresentation = targetPresentation
          _sourceSlideRange = sourceSlideRange
          _layoutMatchingStrategy = layoutMatchingStrategy
          _layoutConversionPreferenceRepository = layoutConversionPreferenceRepository
          _preMigrationLayouts = _targetPresentation.LayoutsList(False)
      End Sub


      Private Sub AdjustShapes(slideBeforePaste As PPT.Slide, slideAfterPaste As PPT.Slide)
          Dim shapeAdjuster = New ShapeAdjuster()
          shapeAdjuster.AdjustShapes(slideBeforePaste, slideAfterPaste)
      End Sub


      ''' <summary>
      ''' For example, before {A, B} and after {A, B, C} yields {C}.
      ''' </summary>
      Private Shared Function GetAddedLayouts(before As List(Of PPT.CustomLayout), after As List(Of PPT.CustomLayout)) As List(Of PPT.CustomLayout)
          Return after.Where(Function(layout) Not before.Contains(layout)).ToList()
      End Function

      Private Shared Sub TryToDeleteLayoutsFromTargetPresentation(layoutsToRemove As List(Of PPT.CustomLayout))
          For Each layout As PPT.CustomLayout In layoutsToRemove
              TryDelete(layout)
          Next
      End Sub


      Private Function GetAllLayoutsFromAllMasterExceptToc(pres As PPT.Presentation) As List(Of PPT.CustomLayout)
          Return pres.DesignsExceptToc.SelectMany(Function(design) design.SlideMaster.CustomLayouts.OfType(Of PPT.CustomLayout)()).ToList()
      End Function

      ''' <summary>
      ''' Failures are swallowed, so a layout that cannot be deleted stays in the presentation and
      ''' no error is reported.
      ''' </summary>
      Private Shared Sub TryDelete(layoutToRemove As PPT.CustomLayout)
          Try
              layoutToRemove.Delete()
          Catch
              ' How to determine whether the layout could be removed ?
          End Try
      End Sub

    Public Async Function ExecuteAsync(slideRange As PPT.SlideRange) As Task(Of PPT.SlideRange) Implements IMigrationOperation.ExecuteAsync

      ' Sorting by SlideIndex puts source slide i at the same position as pasted slide i + 1,
      ' since the slide range is indexed from 1.
      Dim orderedSourceSlides = _sourceSlideRange.ToList().OrderBy(Function(s) s.SlideIndex)

      Dim layoutsAfterPaste As List(Of PPT.CustomLayout) = _targetPresentation.LayoutsList(False)
      _addedLayouts = GetAddedLayouts(_preMigrationLayouts, layoutsAfterPaste)
      Await AdjustSlidesAsync(slideRange, orderedSourceSlides)
      TryToDeleteLayoutsFromTargetPresentation(_addedLayouts)
      Return slideRange
    End Function

    Private Async Function AdjustSlidesAsync(targetSlides As PPT.SlideRange, orderedSourceSlides As IEnumerable(Of PPT.Slide)) As Task
      Log.Info("Slide Migration : Adjust slides")
      ' The pasted range needs at least as many slides as the source range, because each source
      ' index is used to index it.
      Dim lastIndex = orderedSourceSlides.Count() - 1
      For index = 0 To lastIndex
        Dim slideBeforePaste = orderedSourceSlides(index)
        Dim slideAfterPaste = targetSlides(index + 1) 'Shapes IDs are conserved between source and pasted slides. This allows us to know which shapes needs to be checked for migration

        ' Divider slides keep their pasted layout but still go through shape adjustment below.
        If Not slideBeforePaste.IsAgendaSlideOrSectionOrSubsectionDivider Then
          Dim newLayout = Await GetmatchingLayoutAsync(slideBeforePaste.CustomLayout)
          ' A null result leaves the pasted slide's current layout in place.
          If newLayout IsNot Nothing Then
            slideAfterPaste.CustomLayout = newLayout
          End If
        End If
        AdjustShapes(slideBeforePaste, slideAfterPaste)
      Next
    End Function

    Private Async Function GetmatchingLayoutAsync(layoutBeforePaste As PPT.CustomLayout) As Task(Of PPT.CustomLayout)
      Dim preferredTargetLayoutFullName = _layoutConversionPreferenceRepository.GetPreferedTargetLayoutFullName(layoutBeforePaste.FullName)
      Dim candidateLayouts = GetAllLayoutsFromAllMasterExceptToc(_targetPresentation).Except(_addedLayouts).ToList()

      If preferredTargetLayoutFullName IsNot Nothing Then
        ' If no candidate has the preferred name, the matching strategy decides; SingleOrDefault
        ' throws if two candidates share that full name.
        Dim layoutFromSameMaster = candidateLayouts.SingleOrDefault(Function(layout) layout.FullName() = preferredTargetLayoutFullName)
        If layoutFromSameMaster IsNot Nothing Then Return layoutFromSameMaster
      End If

      Dim destinationLayout = Await _layoutMatchingStrategy.MatchLayoutAsync(layoutBeforePaste, candidateLayouts)
      ' Storing the match lets later slides with the same source layout skip the strategy. For
      ' example, the first slide on source layout X stores X to Y, and the next slide on X finds Y
      ' among the candidates above.
      _layoutConversionPreferenceRepository.SetPreferedTargetLayoutFullName(layoutBeforePaste.FullName, destinationLayout.FullName)
      Return destinationLayout
    End Function
  End Class
End Namespace
