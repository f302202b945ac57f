' Arranges the shapes greedily into a grid that must fit inside the container and returns up to
' two candidate solutions. GetResults sorts the shared wrapper list line by line and packs rows,
' then re-sorts the same list column by column and packs columns. Each packer reads the list in
' whatever order the last sort left it, so each sort must come right before its packer. A packer
' that cannot place every shape returns Nothing and is left out. Column results are transposed
' into rows before being wrapped in a Solution.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms

    Public Class AlgoFill
        Inherits BaseAlgo

#Region "Members"


        ''' <summary>
        ''' Both packers read this list in its current order, so GetResults sorts it before each
        ''' one.
        ''' </summary>
        Private _originalList As List(Of ShapeSizeAndPositionWrapper)

        ''' <summary>
        ''' Filled by GetResults, which appends to it on every call rather than clearing it.
        ''' </summary>
        Private ReadOnly _solutions As New List(Of Solution)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="container">Container containing the margin top/left/right/bottom  and the width/height reduction</param>
        Public Sub New(ByRef listOfShapes As System.Collections.Generic.List(Of Microsoft.Office.Interop.PowerPoint.Shape), container As Container, tocHeaderOrFooterDetector As ITocHeaderOrFooterDetector)
            MyBase.New(tocHeaderOrFooterDetector)

            Me.ListOfShapes = listOfShapes
            Me.Container = container

            Me.FilterShapeListFromLorviLinTocShapes(Me.ListOfShapes)

            ' Wrapping happens after filtering, so shapes removed by the filter never reach either
            ' packer.
            _originalList = Me.ListOfShapes.Select(Function(sh) New ShapeSizeAndPositionWrapper(sh)).ToList()
        End Sub

#End Region

#Region "public methods"

        Public Overrides Function GetResults() As List(Of Solution)

            OrderListLineBased(_originalList)

            Dim solOrdLine As Solution = GetResultLine()

            ' The line packer's rows are new lists built by IndexRange, so this re-sort does not
            ' reorder the solution already built.
            OrderListColumnBased(_originalList)

            Dim solOrdCol As Solution = GetResultColumn()

            ' The line solution is added first, so when both exist it sits at index 0.
            If solOrdLine IsNot Nothing Then
                _solutions.Add(solOrdLine)
            End If

            If solOrdCol IsNot Nothing Then
                _solutions.Add(solOrdCol)
            End If

            Return _solutions
        End Function

#End Region

#Region "private methods"

        ''' <summary>
        ''' Packs the sorted shapes into successive columns. Each column takes the longest run of
        ''' remaining shapes whose summed height fits the container, and that run's widest shape is
        ''' charged against the container width. For example, with a container 100 high and heights
        ''' 60, 30, 50, the first column holds 60 and 30 (90), and 50 starts a new column.
        ''' </summary>
        Private Function GetResultColumn() As Solution

            Dim completeSolution = New List(Of List(Of ShapeSizeAndPositionWrapper))
            Dim numberOfShapes = _originalList.Count
            Dim myShapesLeft = numberOfShapes
            Dim shapeFound = False
            Dim accumulatedWidth = 0.0F

            ' Each pass places one column, starting at the first unplaced shape.
            While myShapesLeft > 0
                shapeFound = False
                Dim startIndex = numberOfShapes - myShapesLeft

                Dim count = myShapesLeft
                ' Tries the longest run first and shrinks it by one. A single shape taller than
                ' the container takes count to 0 with nothing found, which ends the whole attempt.
                While count >= 1
                    Dim shapes = IndexRange(_originalList, startIndex, startIndex + count - 1)
                    Dim height = shapes.Sum(Function(item) item.Size.Height)

                    If height <= Me.Container.Height Then
                        Dim shapesOnWidth = IndexRange(_originalList, startIndex, startIndex + count - 1)
                        Dim width = shapesOnWidth.Max(Function(item) item.Size.Width)
                        accumulatedWidth += width

                        ' Once the columns overflow the width, the inner loop ends with shapeFound
                        ' still False, so no shorter run is tried and the method returns Nothing.
                        If accumulatedWidth > Me.Container.Width Then
                            Exit While
                        End If

                        completeSolution.Add(shapes)
                        myShapesLeft -= count
                        shapeFound = True
                        Exit While
                    End If
                    count -= 1
                End While

                If Not shapeFound Then
                    Exit While
                End If
            End While

            ' shapeFound is True only if the last pass placed the final shapes. An empty list
            ' never enters the loop and also gives Nothing.
            If shapeFound Then
                completeSolution = SwapListOfList(completeSolution)

                Return New Solution(completeSolution, SolutionType.FillColumn, Me.Container)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Turns columns into rows: element j of every column goes into row j. With columns [a,b]
        ''' and [c,d,e], the rows become [a,c], [b,d] and [placeholder,e], because a row first
        ''' opened by a later column gets one Nothing-shape wrapper in front.
        ''' </summary>
        Private Shared Function SwapListOfList(ByRef shapesPerColumn As List(Of List(Of ShapeSizeAndPositionWrapper))) As List(Of List(Of ShapeSizeAndPositionWrapper))

            Dim swappedList = New List(Of List(Of ShapeSizeAndPositionWrapper))

            For i = 0 To shapesPerColumn.Count - 1
                For j = 0 To shapesPerColumn(i).Count - 1

                    ' In the first column every index opens a row. Later columns open a row only
                    ' where they reach past the rows made so far.
                    If (i = 0) OrElse (Not j < swappedList.Count) Then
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

        ''' <summary>
        ''' Get a solution aligned according to the line
        ''' </summary>
        Private Function GetResultLine() As Solution
            ' Works like GetResultColumn with the axes swapped. With container width 100 and
            ' widths 40, 40, 40, all three need 120, so the first row takes two (80) and the third
            ' starts a second row.
            Dim completeSolution = New List(Of List(Of ShapeSizeAndPositionWrapper))
            Dim numberOfShapes = _originalList.Count
            Dim myShapesLeft = numberOfShapes
            Dim shapeFound = False

            Dim accumulatedHeight = 0.0F

            While myShapesLeft > 0

                shapeFound = False

                Dim startIndex = numberOfShapes - myShapesLeft
                Dim count = myShapesLeft
                While count >= 1
                    Dim shapes = IndexRange(_originalList, startIndex, startIndex + count - 1)
                    Dim width = shapes.Sum(Function(item) item.Size.Width)

                    If width <= Me.Container.Width Then

                        Dim shapesOnWidth = IndexRange(_originalList, startIndex, startIndex + count - 1)
                        Dim height = shapesOnWidth.Max(Function(item) item.Size.Height)
                        accumulatedHeight += height

                        ' Overflowing the height ends the search with no solution.
                        If accumulatedHeight > Me.Container.Height Then
                            Exit While
                        End If

                        completeSolution.Add(shapes)


                        myShapesLeft -= count
                        shapeFound = True
                        Exit While
                    End If
                    count -= 1
                End While

                If Not shapeFound Then
                    Exit While
                End If
            End While

            If shapeFound Then
                Return New Solution(completeSolution, SolutionType.FillLine, Me.Container)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Copies items fromIndex through toIndex inclusive into a new list and stops at the end of
        ''' source. If fromIndex is greater than toIndex, the result is empty.
        ''' </summary>
        Private Shared Function IndexRange(Of TSomeType) _
          (source As List(Of TSomeType), _
           fromIndex As Integer, _
           toIndex As Integer) As List(Of TSomeType)
            Dim result = New List(Of TSomeType)()

            For index = fromIndex To toIndex
                If source.Count <= index Then
                    Exit For
                End If
                result.Add(source(index))
            Next
            Return result
        End Function


#End Region

    End Class

End Namespace
