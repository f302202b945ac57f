' Moves the text of free text shapes on each slide into empty placeholders that roughly match them
' in size and position, then deletes the emptied shapes. ExecuteAsync processes the slides one
' after another on the calling thread, and for each one, ExecuteOnSingleSlide tests every empty
' placeholder against the remaining text shapes. A text shape is used only when it is the single
' shape that passes both the area-similarity test and the overlap test. Its paragraphs are
' appended to the placeholder with capped indent levels, and its animation is then copied across.
Imports System.Runtime.InteropServices
Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.MigrationOperations
Public Class PlaceholderFiller
    Implements IMigrationOperation

    ''' <summary>
    ''' Two shapes have matching surface area if their area ratio is below the following ratio.
    ''' It means that the area of the text shape must be at least %ge% of the area of the
    ''' placeholder
    ''' </summary>
    Public Const AreaRatioCoefficient As Double = 0.6

    ''' <summary>
    ''' Two shapes will be matching if their overlapping is big enough. This ratio represents how
    ''' much of the text shape must be overlapped by the placeholder to consider both shapes
    ''' matching
    ''' </summary>
    Public Const OverlappingRatioThreshold As Double = 0.6

    ''' <summary>
    ''' Indent levels copied from source paragraphs are capped at this value.
    ''' </summary>
    Private Const MaxIndentLevel As Integer = 5

    Public ReadOnly Property OperationName As String = Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.AdjustingSlidesNewLayouts Implements IMigrationOperation.OperationName

    ''' <summary>
    ''' All work happens before returning, so the task is already complete and wraps the same slide
    ''' range it was given.
    ''' </summary>
    Public Function ExecuteAsync(slideRange As SlideRange) As Task(Of SlideRange) Implements IMigrationOperation.ExecuteAsync
        Log.Info("Slide Migration Operations : Executing PlaceholderFiller")
        For Each slide As Slide In slideRange.ToList()
            ExecuteOnSingleSlide(slide)
        Next
        Log.Info("Slide Migration Operations : Finished Executing PlaceholderFiller")
        Return Task.FromResult(slideRange)
    End Function

    Private Shared Sub ExecuteOnSingleSlide(slide As Slide)
        Dim listAllShape As List(Of Shape) = slide.ShapeList()
        Dim placeholders As List(Of Shape) = slide.PlaceholderList()
        ' The Where is lazy, so the text check on each placeholder runs as the loop below reaches
        ' it.
        Dim placeholdersWithoutText As IEnumerable(Of Shape) = placeholders.Where(
        Function(s As Shape)
            Return s.HasTextFrame AndAlso Not s.TextFrame.HasText
        End Function)
        Dim nonPlaceholdersWithText As List(Of Shape) = GetNonPlaceholderShapesWithText(placeholders, listAllShape)
        Dim filledPlaceholders As New List(Of Shape)
        For Each placeholder In placeholdersWithoutText
            Dim matchingShape = FillPlaceholderIfPossibleAndReturnMatchingShape(placeholder, nonPlaceholdersWithText)
            If matchingShape IsNot Nothing Then
                filledPlaceholders.Add(matchingShape)
                ' Removing the matched shape means one text shape can fill at most one
                ' placeholder.
                nonPlaceholdersWithText.Remove(matchingShape)
            End If
        Next

        ' Deletion waits until every placeholder has been processed, so matched shapes stay on the
        ' slide until then.
        filledPlaceholders.ForEach(Sub(s) s.Delete())
    End Sub

    Private Shared Function FillPlaceholderIfPossibleAndReturnMatchingShape(placeholder As Shape, textShapes As List(Of Shape)) As Shape
        Dim matchingShapes As List(Of Shape) = GetMatchingShapes(placeholder, textShapes)
        ' With zero matches or several candidates, the placeholder is left empty, so an ambiguous
        ' layout is never guessed.
        If matchingShapes.Count = 1 Then
            FillPlaceholderWithShapeContentAndCopyAnimations(placeholder, matchingShapes.Single())
            Return matchingShapes.Single
        End If
        Return Nothing
    End Function

    Private Shared Function GetMatchingShapes(shape As Shape, candidates As List(Of Shape)) As List(Of Shape)
        Return candidates.Where(Function(candidate As Shape) AreMatching(shape, candidate)).ToList()
    End Function

    Private Shared Function AreMatching(shape1 As Shape, shape2 As Shape) As Boolean
        ' The area test divides by the placeholder's area (shape1), while the overlap test divides
        ' by the text shape's area (shape2).
        Return ShapesHaveAlmostTheSameSurface(shape1, shape2) AndAlso ShapesAreOverlapping(shape1, shape2)
    End Function

    Private Shared Sub FillPlaceholderWithShapeContentAndCopyAnimations(placeholder As Shape, shape As Shape)
        ' Passing -1 for start and length selects every paragraph of the source text.
        Dim textRange As TextRange = shape.TextFrame.TextRange.Paragraphs(-1, -1)
        Dim placeholderTextRange As TextRange = placeholder.TextFrame.TextRange
        For Each paragraph As TextRange In textRange
            InsertParagraphInPlaceholder(placeholderTextRange, paragraph)
        Next
        TryPickupAndApplyAnimation(shape, placeholder)
    End Sub

    ''' <summary>
    ''' Late-bound calls through CObj; a COMException is ignored without logging, and any other
    ''' exception is only logged, so a failed animation copy never stops filling.
    ''' </summary>
    Private Shared Sub TryPickupAndApplyAnimation(shape As Shape, placeholder As Shape)
        Try
            CObj(shape).PickupAnimation()
            CObj(placeholder).ApplyAnimation()
        Catch ex As COMException

        Catch e As Exception
            Log.[Error]("Could not copy animations", e)
        End Try
    End Sub

    Private Shared Sub InsertParagraphInPlaceholder(placeholderTextRange As TextRange, paragraph As TextRange)
        placeholderTextRange.InsertAfter(paragraph.Text)
        ' After InsertAfter, the last paragraph is the newly added one, and it receives the source
        ' indent limited to MaxIndentLevel.
        placeholderTextRange.Paragraphs(placeholderTextRange.Paragraphs(-1, -1).Count).IndentLevel = Math.Min(paragraph.IndentLevel, MaxIndentLevel)
    End Sub

    Private Shared Function GetNonPlaceholderShapesWithText(placeholders As List(Of Shape), shapes As List(Of Shape)) As List(Of Shape)
        ' Except is a set operation, so duplicate shapes in the list are also collapsed.
        Dim listAllNonPlaceholderShapes As IEnumerable(Of Shape) = shapes.Except(placeholders)
        Return listAllNonPlaceholderShapes.Where(Function(shape As Shape) shape.HasTextFrame AndAlso shape.TextFrame.HasText).ToList()
    End Function

    Private Shared Function ShapesHaveAlmostTheSameSurface(shape1 As Shape, shape2 As Shape) As Boolean
        Dim area1 As Single = GetShapeArea(shape1)
        Dim area2 As Single = GetShapeArea(shape2)
        ' For example, a 100x50 placeholder (area 5000) and an 80x40 text shape (area 3200) give
        ' |3200-5000|/5000 = 0.36, which passes. Any text area from 40% to 160% of the placeholder
        ' passes. A zero-area placeholder yields NaN or infinity, so it never passes.
        Dim areaRatio As Double = Math.Abs(area2 - area1) / area1
        Return areaRatio <= AreaRatioCoefficient
    End Function

    Private Shared Function ShapesAreOverlapping(shape1 As Shape, shape2 As Shape) As Boolean
        ' For example, a text shape of area 3200 with an overlap of 2000 gives 0.625, which
        ' exceeds 0.6 and matches. Exactly 0.6 does not match.
        Dim overlappingAreaRatio As Double = GetOverlappingArea(shape1, shape2) / GetShapeArea(shape2)
        Return overlappingAreaRatio > OverlappingRatioThreshold
    End Function

    Private Shared Function GetShapeArea(shape As Shape) As Single
        Return shape.Width * shape.Height
    End Function

    Private Shared Function GetOverlappingArea(shape1 As Shape, shape2 As Shape) As Single
        ' The intersection rectangle is bounded by the larger top and left edges and the smaller
        ' bottom and right edges.
        Dim overlappingTop As Single = Math.Max(shape1.Top, shape2.Top)
        Dim overlappingLeft As Single = Math.Max(shape1.Left, shape2.Left)
        Dim overlappingBottom As Single = Math.Min(shape1.Bottom(), shape2.Bottom())
        Dim overlappingRight As Single = Math.Min(shape1.Right(), shape2.Right())
        ' Disjoint shapes would give negative sides here, so they return 0; shapes that only touch
        ' along an edge yield zero area.
        If overlappingBottom < overlappingTop OrElse overlappingRight < overlappingLeft Then
            Return 0
        End If

        Return (overlappingBottom - overlappingTop) * (overlappingRight - overlappingLeft)
    End Function
End Class
End Namespace
