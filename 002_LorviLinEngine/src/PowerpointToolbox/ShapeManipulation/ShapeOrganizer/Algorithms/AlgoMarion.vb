' Builds one fixed grid layout for each distinct group size, all from the same shape order. The
' constructor filters, wraps and sorts the shapes once. GetResults generates the grids on its
' first call. Column-based grids are transposed so that their groups become columns.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms

    Public Class AlgoMarion
        Inherits BaseAlgo

#Region "Members"

        ''' <summary>
        ''' This value picks the sort order and decides whether GetSolution transposes. It is also
        ''' the type given to every Solution.
        ''' </summary>
        Private ReadOnly _solType As SolutionType
        Private ReadOnly _originalList As List(Of ShapeSizeAndPositionWrapper)

        Private ReadOnly _solutions As New List(Of Solution)

#End Region

#Region "Constructor"

        Public Sub New(ByRef listOfShapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape), solType As SolutionType, container As Container, tocHeaderOrFooterDetector As ITocHeaderOrFooterDetector)
            MyBase.New(tocHeaderOrFooterDetector)

            Me._solType = solType
            Me.ListOfShapes = listOfShapes
            Me.Container = container

            Me.FilterShapeListFromLorviLinTocShapes(Me.ListOfShapes)

            _originalList = Me.ListOfShapes.Select(Function(sh) New ShapeSizeAndPositionWrapper(sh)).ToList()

            Select Case solType
                Case SolutionType.ColumnBased
                    OrderListColumnBased(_originalList)
                Case Else
                    OrderListLineBased(_originalList)
            End Select

        End Sub

#End Region

#Region "private methods"

        Private Sub GenerateResults()
            ' Generation runs only once, so later calls return the same list.
            If _solutions.Count = 0 Then
                Dim numberOfShapes = (_originalList.Count)
                For i = 1 To numberOfShapes
                    ' i is the number of groups and othNumb the group size needed to hold every
                    ' shape. For 5 shapes, i = 1..5 gives sizes 5, 3, 2, 2, 1, so i = 4 repeats
                    ' size 2 and is skipped.
                    Dim othNumb = CInt(Math.Ceiling(_originalList.Count / i))
                    If ((i <> 1) AndAlso (othNumb <> CInt(Math.Ceiling(_originalList.Count / (i - 1))))) OrElse (i = 1) Then
                        _solutions.Add(GetSolution(i, othNumb))
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Same transposition as in AlgoFill, including the single Nothing-shape pad in front of
        ''' rows opened by later groups.
        ''' </summary>
        Private Shared Function SwapListOfList(ByRef shapesPerColumn As List(Of List(Of ShapeSizeAndPositionWrapper))) As List(Of List(Of ShapeSizeAndPositionWrapper))

            Dim swappedList = New List(Of List(Of ShapeSizeAndPositionWrapper))
            For i = 0 To shapesPerColumn.Count - 1
                For j = 0 To shapesPerColumn(i).Count - 1

                    If (i = 0) OrElse (j >= swappedList.Count) Then
                        swappedList.Add(New List(Of ShapeSizeAndPositionWrapper))
                    End If
                    ' if line empty add a null pointer shape
                    If (swappedList(j).Count = 0) AndAlso (i <> 0) Then
                        swappedList(j).Add(New ShapeSizeAndPositionWrapper(Nothing))
                    End If

                    swappedList(j).Add(CType(shapesPerColumn(i)(j), ShapeSizeAndPositionWrapper))
                Next
            Next

            Return swappedList
        End Function

        Private Function GetSolution(line As Integer, col As Integer) As Solution
            Dim completeSolution = New List(Of List(Of ShapeSizeAndPositionWrapper))
            For i = 0 To line - 1
                completeSolution.Add(New List(Of ShapeSizeAndPositionWrapper))

                For j = 0 To col - 1

                    If (j + (i * col)) >= _originalList.Count Then
                        Exit For
                    End If

                    completeSolution(i).Add(_originalList(j + (i * col)))
                Next
            Next

            If _solType = SolutionType.ColumnBased Then
                completeSolution = SwapListOfList(completeSolution)
            End If

            Return New Solution(completeSolution, _solType, Me.Container)
        End Function

#End Region

#Region "public methods"

        Public Overrides Function GetResults() As List(Of Solution)
            GenerateResults()
            Return _solutions
        End Function

#End Region

    End Class

End Namespace
