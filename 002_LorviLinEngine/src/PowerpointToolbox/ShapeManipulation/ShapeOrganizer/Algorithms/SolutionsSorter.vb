' Reduces a list of layout solutions to one per line and column count, then orders the survivors.
' RemoveOverlapsAndSortSolutions runs the steps in a fixed order. First, deduplication replaces
' the working list. Next, Pareto grades over critical width, critical height and empty space order
' that list. Then the first rectangle-based solution moves to the output list. Finally, the
' remaining solutions are sorted by line count and appended.
Imports DotNetMatrix
Imports System.ComponentModel
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model


Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms
Public Class SolutionsSorter

    Private _solutions As List(Of Solution)

    ''' <summary>
    ''' Filled only by PutBestRectangleFirst and then SortRemainingSolutionsByNumberOfLines, so any
    ''' rectangle-based solution lands at index 0.
    ''' </summary>
    Private ReadOnly _sortedAndFilteredSolutions As New List(Of Solution)


    Public Sub New(ByRef initialSolutions As List(Of Solution))
        _solutions = initialSolutions
    End Sub

    ''' <summary>
    ''' RemoveOverlaps must run first because it replaces _solutions with the deduplicated list that
    ''' scoring and sorting work on.
    ''' </summary>
    Public Function RemoveOverlapsAndSortSolutions() As List(Of Solution)
        Me.RemoveOverlaps()
        Me.Sort()
        Return _sortedAndFilteredSolutions
    End Function

    Private Sub Sort()
        SortAccordingtoAggregatedScore()
        PutBestRectangleFirst()
        SortRemainingSolutionsByNumberOfLines()
    End Sub

    Private Sub SortAccordingtoAggregatedScore()
        Dim solutionsMatrix As GeneralMatrix = GetMatrix(_solutions)
        If (solutionsMatrix.RowDimension > 0) Then
            ' All three criteria get an equal weight of 1. Grades come back by row index, so
            ' scores(i) belongs to _solutions(i), and the ascending sort puts the lowest score
            ' first.
            Dim scores() As Double = Tools.Matrix.ParetoFilter.ParetoFilter.ComputeSolutionGrades(solutionsMatrix, New Double() {1, 1, 1})
            AssignScoresToSolution(scores)
            _solutions.Sort(Function(x, y) x.Score.CompareTo(y.Score))
        End If
    End Sub

    Private Sub AssignScoresToSolution(ByRef scores() As Double)
        For i As Integer = 0 To _solutions.Count - 1
            _solutions(i).Score = scores(i)
        Next
    End Sub


    Private Sub SortRemainingSolutionsByNumberOfLines()
        _solutions.Sort(Function(x, y) x.GetLineCount.CompareTo(y.GetLineCount))
        _sortedAndFilteredSolutions.AddRange(_solutions)
    End Sub

    ''' <summary>
    ''' Return follows the Remove at once, so the For Each enumerator is never advanced over the
    ''' changed list.
    ''' </summary>
    Private Sub PutBestRectangleFirst()
        For Each sol In _solutions
            If (sol.Type = SolutionType.RectangleBased) Then
                _sortedAndFilteredSolutions.Add(sol)
                _solutions.Remove(sol)
                Return
            End If
        Next
    End Sub

    Private Function GetMatrix(results As List(Of Solution)) As GeneralMatrix
        ' Each solution gets one row with three columns: critical width, critical height and empty
        ' space.
        Dim solScores(results.Count - 1)() As Double
        For i As Integer = 0 To _solutions.Count - 1
            solScores(i) = New Double(2) {}
            solScores(i)(0) = _solutions(i).GetCritWidth
            solScores(i)(1) = _solutions(i).GetCritHeight
            solScores(i)(2) = _solutions(i).GetEmptySpace
        Next

        Return New GeneralMatrix(solScores)
    End Function


    Private Sub RemoveOverlaps()
        Dim finalResults As New List(Of Solution)
        ' Anonymous-type keys compare by value, so solutions with equal line and column counts
        ' share a group. For example, with two 2x3 solutions, one ColumnBased and one Original,
        ' only the ColumnBased one is kept.
        For Each group In _solutions.GroupBy(Function(sol) New With {Key .numberOfLines = sol.GetLineCount, Key .NumberOfColumns = sol.GetColumnCount})
            Dim orderedGroup As IEnumerable(Of Solution) = group
            If (group.Count > 1) Then
                orderedGroup = group.OrderBy(Function(sol) GetSolutionTypeRank(sol))
            End If
            finalResults.Add(orderedGroup.First())
        Next
        _solutions = finalResults
    End Sub

    ''' <summary>
    ''' In RemoveOverlaps the lower rank wins, and any type not listed here throws.
    ''' </summary>
    Private Shared Function GetSolutionTypeRank(sol As Solution) As Integer
        Select Case sol.Type
            Case SolutionType.RectangleBased
                Return 1
            Case SolutionType.ColumnBased
                Return 2
            Case SolutionType.LineBased
                Return 3
            Case SolutionType.FillColumn
                Return 4
            Case SolutionType.FillLine
                Return 5
            Case SolutionType.Original
                Return 6
            Case Else
                Throw New InvalidEnumArgumentException("Type")
        End Select
    End Function

End Class
End Namespace
