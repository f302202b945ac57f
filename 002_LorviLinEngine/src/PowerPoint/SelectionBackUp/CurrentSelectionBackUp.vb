' Saves the current PowerPoint selection before running a caller's action and puts it back
' afterwards, even when the action throws. Both saving and restoring run through the Office
' dispatcher, and any exception they raise is logged rather than passed on. Restoring works from
' coarse to fine: slides first, then shapes, then a text span, and it stops at the first level
' that cannot be applied. The Selection object is taken once, at construction.
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SelectionBackUp
Class CurrentSelectionBackUp
  Inherits PotentiallyInvalidComObject.OfficeDispatcher

  Private _presentation As Presentation
  Private _selection As Selection
  Private _storedSlideRange As SlideRange
  Private _storedShapeRange As ShapeRange
  Private _storedTextRangeStart As Integer
  Private _storedTextRangeLength As Integer
  Private _currentSlide As ISlideAdapter

  Public Sub New()
    MyBase.New()
    ' -1 means no text span was stored, and CanSelectTextRange checks for this.
    _storedTextRangeStart = -1
    Dispatch(AddressOf Initialize)
  End Sub

  Private Sub Initialize()
    _selection = Engine.PowerPoint.Application.ActiveWindow.Selection
  End Sub

  Public Sub PerformWithBackUp(action As Action)
    Try
      ' The Finally block restores the selection even if the action throws. Because SafeDispatch
      ' swallows its own errors, a failed save or restore never hides the action's result or
      ' exception.
      SafeDispatch(AddressOf StoreCurrentSelection)
      action.Invoke()
    Finally
      SafeDispatch(AddressOf RestoreSavedSelection)
    End Try
  End Sub

  Public Function PerformWithBackUp(Of T)(func As Func(Of T)) As T
    Try
      SafeDispatch(AddressOf StoreCurrentSelection)
      Return func.Invoke()
    Finally
      SafeDispatch(AddressOf RestoreSavedSelection)
    End Try
  End Function

  Private Shared Sub SafeDispatch(action As Action)
    Dispatch(Sub()
               Try
                 action.Invoke()
               Catch ex As Exception
                 Log.Error($"An exception occurred while performing {action.GetMethodInfo().Name}.", ex)
               End Try
             End Sub)
  End Sub

  Private Sub StoreCurrentSelection()
    _presentation = _selection.Application.ActivePresentation
    ' With nothing selected, only the presentation is recorded and the stored ranges keep their
    ' earlier values.
    If _selection.Type = PpSelectionType.ppSelectionNone Then
      Return
    End If

    _storedSlideRange = _selection.SaferSlideRange()
    _currentSlide = GetCurrentSlide()

    If _selection.Type = PpSelectionType.ppSelectionSlides Then
      Return
    End If

    ' For shapes inside a group, the child range is kept so that the grouped items are reselected
    ' rather than the whole group.
    _storedShapeRange = If(_selection.HasChildShapeRange, _selection.ChildShapeRange, _selection.ShapeRange)

    ' Only a text selection records a start and length.
    If _selection.Type <> PpSelectionType.ppSelectionText Then
      Return
    End If

    Dim textRange = _selection.TextRange
    _storedTextRangeStart = textRange.Start
    _storedTextRangeLength = textRange.Length
  End Sub

  Private Sub RestoreSavedSelection()
    _presentation.TryActivate(0)

    If CanSelectSlideRange() Then
      ' The stored slide is focused before the range is selected.
      _currentSlide.Focus()
      _storedSlideRange?.Select()
    Else
      Return
    End If

    If CanSelectShapeRange() Then
      _storedShapeRange.Select(MsoTriState.msoTrue)
    Else
      Return
    End If

    If CanSelectTextRange() Then
      RestoreTextSelection()
    End If
  End Sub

  Private Function GetCurrentSlide() As ISlideAdapter
    ' The range indexer starts at 1. For a stored range of slides 3 and 5, slide 3 becomes the
    ' current slide. Single throws if no adapter matches, and SafeDispatch then logs that error.
    Dim currentSlideIndex = _storedSlideRange(1).SlideIndex
    Return New PresentationAdapter(Engine.PowerPoint.Application.ActivePresentation).
                      AllSlides.
                      Single(Function(slide) slide.Index = currentSlideIndex)
  End Function

  Private Function CanSelectSlideRange() As Boolean
    Return Not _storedSlideRange Is Nothing AndAlso _storedSlideRange.Count > 0
  End Function

  Private Function CanSelectShapeRange() As Boolean
    ' Shapes are restored only when exactly one slide was stored, so a stored two-slide range
    ' stops after the slides are selected.
    Return Not _storedShapeRange Is Nothing AndAlso _storedSlideRange.Count = 1 AndAlso _storedShapeRange.Count > 0
  End Function

  Private Function CanSelectTextRange() As Boolean
    ' Text is restored only for a single shape with non-empty text and a recorded start.
    Return _storedShapeRange.Count = 1 AndAlso
           _storedShapeRange(1).GetNonEmptyTextRangeOrNothing() IsNot Nothing AndAlso
           _storedTextRangeStart > -1
  End Function

  Private Sub RestoreTextSelection()
    Dim shapeTextRange = _storedShapeRange(1).TextFrame.TextRange
    ' Reselects the stored span. For example, start 5 and length 3 selects those three characters
    ' of the shape's text.
    shapeTextRange.Characters(_storedTextRangeStart, _storedTextRangeLength).Select()
  End Sub

End Class
End Namespace
