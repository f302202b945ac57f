' Computes candidate layouts for a set of PowerPoint shapes in a container. AlgoMarion runs three
' times (rectangle, line and column based) and AlgoFill runs once, all over the same shape list
' and the same detector. Only solutions that SolutionValidation accepts for the margin mode are
' kept. The kept solutions go to SolutionsSorter, whose result becomes the list. An Original
' solution with the current positions is then placed first.
Imports pp = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Public Class ShapeOrganizer
    Implements IOrganizer


    ''' <summary>
    ''' ComputeSolutions returns an empty list when given fewer shapes than this.
    ''' </summary>
    Public Const MinimumShapesPerSlide As Integer = 1

    Private ReadOnly _tocHeaderOrFooterDetector As ITocHeaderOrFooterDetector

    Friend Sub New()
        Me.New(New TocHeaderOrFooterDetector())
    End Sub

    ''' <summary>
    ''' The parameterless constructor passes a new TocHeaderOrFooterDetector here, so every
    ''' algorithm run shares this one detector.
    ''' </summary>
    Friend Sub New(ByVal tocHeaderOrFooterDetector As ITocHeaderOrFooterDetector)
        _tocHeaderOrFooterDetector = tocHeaderOrFooterDetector
    End Sub

    Public Function ComputeSolutions(shapes As List(Of pp.Shape),
                                     activeContainer As Container,
                                     marginMode As ArrangeMarginModes) As IEnumerable(Of ISolution) _
        Implements IOrganizer.ComputeSolutions

        Dim solutions As New List(Of Solution)

        ' Missing input gives an empty list rather than Nothing, so callers can always enumerate
        ' the result.
        If shapes Is Nothing OrElse
           shapes.Count < MinimumShapesPerSlide OrElse
           activeContainer Is Nothing Then

            Return solutions
        End If

        ' The copy keeps the algorithms from working on the caller's list object.
        Dim allShapes As List(Of pp.Shape) = New List(Of pp.Shape)(shapes)

        Dim marionCroche As New AlgoMarion(allShapes, SolutionType.RectangleBased, activeContainer, _tocHeaderOrFooterDetector)
        solutions.AddRange(GetValidResults(marionCroche.GetResults(), marginMode))

        Dim marionLigne As New AlgoMarion(allShapes, SolutionType.LineBased, activeContainer, _tocHeaderOrFooterDetector)
        solutions.AddRange(GetValidResults(marionLigne.GetResults(), marginMode))

        Dim marionColonne As New AlgoMarion(allShapes, SolutionType.ColumnBased, activeContainer, _tocHeaderOrFooterDetector)
        solutions.AddRange(GetValidResults(marionColonne.GetResults(), marginMode))

        Dim fillAlgo As New AlgoFill(allShapes, activeContainer, _tocHeaderOrFooterDetector)
        solutions.AddRange(GetValidResults(fillAlgo.GetResults(), marginMode))

        ' With no valid computed solution, the Original entry is not added, so a non-empty result
        ' always holds at least one computed solution after index 0.
        If solutions.Count = 0 Then
            Return solutions
        End If

        Dim sorter As New SolutionsSorter(solutions)
        solutions = sorter.RemoveOverlapsAndSortSolutions()

        ' The Original is inserted after sorting, so the sorter never removes or reorders it.
        solutions.Insert(0, GetDefaultPositions(allShapes))

        Return solutions
    End Function

    Private Shared Function GetValidResults(ByRef solutions As List(Of Solution), marginMode As ArrangeMarginModes) As List(Of Solution)
        Return solutions.Where(Function(sol As Solution) SolutionValidation.IsValid(sol, marginMode)).ToList()
    End Function

    ''' <summary>
    ''' All shapes go into one group with their current left, top and size, tagged Original.
    ''' </summary>
    Private Shared Function GetDefaultPositions(shapes As List(Of pp.Shape)) As Solution
        Dim sizeAndPositionWrappers = New List(Of List(Of ShapeSizeAndPositionWrapper)) From {
            New List(Of ShapeSizeAndPositionWrapper)
        }

        For Each shape As pp.Shape In shapes
            sizeAndPositionWrappers.First.Add(New ShapeSizeAndPositionWrapper(shape))
        Next
        Return New Solution(sizeAndPositionWrappers, SolutionType.Original, Nothing)
    End Function

End Class
End Namespace
