' Holds one candidate arrangement of slide shapes as a grid of lines, each line a list of shape
' wrappers, together with the container that bounds it. The scoring methods (GetEmptySpace,
' GetCritWidth and GetCritHeight) measure the grid by its unused space and its size spread,
' picking line or column measures by the solution type. Apply first brings every shape to the
' front and then dispatches on the type to a layout routine. Each layout routine gets its gap
' sizes from the spacing helpers, then walks the grid, moving a position point and writing Left
' and Top onto each shape.
Imports System.ComponentModel
Imports Microsoft.Office.Core
Imports LorviLin.TInterfaces.Engine.Model

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    ''' <summary>
    ''' Represents the data required to draw all the shapes of one solution
    ''' </summary>
    Public Class Solution
        Implements ISolution

        ''' <summary>
        ''' Supplies the bounds (Left, Top, Width, Height) and text margins that every spacing,
        ''' empty-space and drawing calculation is measured against.
        ''' </summary>
        Friend ReadOnly Container As Container

        ''' <summary>
        ''' List of shapes assorted in column order
        ''' </summary>
        Friend ReadOnly Shapes As New List(Of List(Of ShapeSizeAndPositionWrapper))

        ''' <summary>
        ''' Type of the solution 
        ''' </summary>
        Friend ReadOnly Property Type As SolutionType Implements ISolution.Type

        Friend Score As Double

        ''' <summary>
        ''' Is it to organize the shapes based on their original position or is it a solution generated ?
        ''' </summary>
        Friend ReadOnly Property IsInitialPosition As Boolean
            Get
                ' An Original solution ignores the margin and centering options and puts each
                ' shape back at its stored position.
                Return (Type = SolutionType.Original)
            End Get
        End Property

        ''' <summary>
        ''' Getter for the number of shapes in the solution
        ''' </summary>
        Friend ReadOnly Property NumberOfShapes As Integer Implements ISolution.NumberOfShapes
            Get
                ' Lines may hold different numbers of shapes, so the total is summed per line
                ' rather than taken as lines times columns.
                Return Shapes.Sum(Function(list) list.Count)
            End Get
        End Property

        ''' <summary>
        ''' The list passed in replaces the field's initial empty list, and the caller's list object
        ''' is kept by reference; Type is set through its backing field because the property is
        ''' read-only.
        ''' </summary>
        Friend Sub New(shapes As List(Of List(Of ShapeSizeAndPositionWrapper)), solutionType As SolutionType, container As Container)
            _Type = solutionType
            Me.Shapes = shapes
            Me.Container = container
        End Sub

        ''' <summary>
        ''' The column count is the length of the longest line, so shorter lines simply have no
        ''' shape in the trailing columns; Enumerable.Max throws on an empty Shapes list, so at
        ''' least one line is required.
        ''' </summary>
        Friend ReadOnly Property GetColumnCount As Integer Implements ISolution.GetColumnCount
            Get
                Return Shapes.Max(Function(line) line.Count)
            End Get
        End Property

        Friend ReadOnly Property GetLineCount As Integer Implements ISolution.GetLineCount
            Get
                Return Shapes.Count
            End Get

        End Property

        ''' <summary>
        ''' Counts only lines that reach index col and whose wrapper actually holds a shape, so
        ''' empty wrappers add no vertical gap in column layouts.
        ''' </summary>
        Private Function GetNumberOfLinesInColumn(col As Integer) As Integer
            Return Shapes.AsEnumerable().Count(Function(line) line.Count > col AndAlso line(col).Shape IsNot Nothing)
        End Function

        ''' <summary>
        ''' Similarity compares only the type and the grid dimensions, not shape sizes or order: any
        ''' two RectangleBased solutions with 2 lines and 3 columns count as similar.
        ''' </summary>
        Public Function IsSimilar(other As ISolution) As Boolean _
            Implements ISolution.IsSimilar

            Return other IsNot Nothing AndAlso Type = other.Type AndAlso GetLineCount = other.GetLineCount AndAlso
                   GetColumnCount = other.GetColumnCount
        End Function

        ''' <summary>
        ''' Computes the sample variance of the widths in one line: the mean first, then the sum of
        ''' squared differences divided by n-1. Widths 10, 20, 30 give mean 20, squares 100, 0, 100
        ''' and result 200/2 = 100. With one shape or none it returns 0, which also avoids the n-1
        ''' divisor becoming zero.
        ''' </summary>
        Private Function GetLineWidthDeviation(line As Integer) As Single
            Dim moy As Single = 0
            Dim somme As Integer

            If Shapes(line).Count <= 1 Then Return moy

            For i = 0 To Shapes(line).Count - 1
                moy += Shapes(line)(i).Size.Width
            Next

            moy = moy / Shapes(line).Count

            somme = 0

            For i = 0 To Shapes(line).Count - 1
                ' CInt rounds each squared difference to a whole number (banker's rounding) before
                ' it is added to the integer sum.
                somme += CInt((Shapes(line)(i).Size.Width - moy) ^ 2)
            Next

            Return CSng(somme / (Shapes(line).Count - 1))
        End Function

        ''' <summary>
        ''' Same sample variance as the width version, taken over the heights of the shapes in one
        ''' line.
        ''' </summary>
        Private Function GetLineHeightDeviation(line As Integer) As Single
            Dim moy As Single = 0
            Dim somme As Integer

            If Shapes(line).Count <= 1 Then Return moy

            For i = 0 To Shapes(line).Count - 1
                moy += Shapes(line)(i).Size.Height
            Next

            moy = moy / Shapes(line).Count

            somme = 0

            For i = 0 To Shapes(line).Count - 1
                somme += CInt((Shapes(line)(i).Size.Height - moy) ^ 2)
            Next

            Return CSng(somme / (Shapes(line).Count - 1))
        End Function

        ''' <summary>
        ''' The first pass sums widths only over lines long enough to have a shape at index col and
        ''' counts them, so ragged lines do not take part in the mean.
        ''' </summary>
        Private Function GetColWidthDeviation(col As Integer) As Single
            Dim moy As Single = 0
            Dim somme As Integer
            Dim count = 0

            For Each list In Shapes
                If list.Count > col Then
                    moy += list(col).Size.Width
                    count += 1
                End If
            Next

            ' Fewer than two shapes in the column gives 0, which keeps count - 1 from being zero.
            If count <= 1 Then Return 0

            moy = moy / count

            somme = 0

            For i = 0 To count - 1
                somme += CInt((Shapes(i)(col).Size.Width - moy) ^ 2)
            Next

            Return CSng(somme / (count - 1))
        End Function

        ''' <summary>
        ''' Height counterpart of the column width variance, with the same first pass and the same
        ''' guard for fewer than two shapes.
        ''' </summary>
        Private Function GetColHeightDeviation(col As Integer) As Single
            Dim moy As Single = 0
            Dim somme As Integer
            Dim count = 0

            For Each list In Shapes
                If list.Count > col Then
                    moy += list(col).Size.Height
                    count += 1
                End If
            Next

            If count <= 1 Then Return 0

            moy = moy / count

            somme = 0

            For i = 0 To count - 1
                somme += CInt((Shapes(i)(col).Size.Height - moy) ^ 2)
            Next

            Return CSng(somme / (count - 1))
        End Function

        ''' <summary>
        ''' Divides each column's width variance by that column's widest shape so that wide and
        ''' narrow columns are comparable, then keeps the worst column; variance 100 with a widest
        ''' shape of 50 gives 2.
        ''' </summary>
        Private Function GetColWidthMaxDeviation() As Single
            Dim listColWD As New List(Of Single)

            For i = 0 To GetColumnCount - 1
                listColWD.Add(GetColWidthDeviation(i) / GetColumnMaxWidth(i))
            Next

            Return listColWD.Max
        End Function

        ''' <summary>
        ''' Same normalisation for column heights: the height variance is divided by the column's
        ''' tallest shape, and the largest ratio is returned.
        ''' </summary>
        Private Function GetMaxSDHeightCol() As Single
            Dim listColHD As New List(Of Single)

            For i = 0 To GetColumnCount - 1
                listColHD.Add(GetColHeightDeviation(i) / GetColumnMaxHeight(i))
            Next

            Return listColHD.Max
        End Function

        ''' <summary>
        ''' Line counterpart: each line's height variance is divided by its tallest shape, and the
        ''' maximum over all lines is returned.
        ''' </summary>
        Private Function GetMaxSDHeightLine() As Single
            Dim listLineHD As New List(Of Single)

            For i = 0 To GetLineCount - 1
                listLineHD.Add(GetLineHeightDeviation(i) / GetLineMaxHeight(i))
            Next

            Return listLineHD.Max
        End Function

        ''' <summary>
        ''' Each line's width variance is divided by its widest shape, and the largest ratio over
        ''' all lines is returned.
        ''' </summary>
        Private Function GetMaxSDWidthLine() As Single
            Dim listLineWD As New List(Of Single)

            For i = 0 To GetLineCount - 1
                listLineWD.Add(GetLineWidthDeviation(i) / GetLineMaxWidth(i))
            Next

            Return listLineWD.Max
        End Function

        ''' <summary>
        ''' Fraction of the container width each line leaves unused, keeping the worst; a 720-wide
        ''' container holding a line of shapes totalling 540 gives (720-540)/720 = 0.25.
        ''' </summary>
        Private Function GetMaxEmptyLine() As Single
            Dim listLineEW As New List(Of Single)

            For i = 0 To GetLineCount - 1
                listLineEW.Add((Container.Width - GetLineTotalWidth(i)) / Container.Width)
            Next

            Return listLineEW.Max
        End Function

        ''' <summary>
        ''' Vertical counterpart: the share of the container height left free by each column's
        ''' summed shape heights, maximised over columns.
        ''' </summary>
        Private Function GetMaxEmptyCol() As Single
            Dim listColEW As New List(Of Single)

            For i = 0 To GetColumnCount - 1
                listColEW.Add((Container.Height - GetColumnTotalHeight(i)) / Container.Height)
            Next

            Return listColEW.Max
        End Function

        ''' <summary>
        ''' Column types are judged on their columns and RectangleBased on the average of both
        ''' measures. LineBased, FillLine and Original all fall through to the line measure.
        ''' </summary>
        Friend Function GetEmptySpace() As Single
            If Type = SolutionType.ColumnBased OrElse Type = SolutionType.FillColumn Then
                Return GetMaxEmptyCol()
            ElseIf Type = SolutionType.RectangleBased Then
                Return (GetMaxEmptyCol() + GetMaxEmptyLine()) / 2
            End If

            Return GetMaxEmptyLine()
        End Function

        ''' <summary>
        ''' Only ColumnBased and FillColumn use column statistics; every other type, RectangleBased
        ''' included, uses the per-line width spread.
        ''' </summary>
        Friend Function GetCritWidth() As Single
            If Type = SolutionType.ColumnBased OrElse Type = SolutionType.FillColumn Then
                Return GetColWidthMaxDeviation()
            End If

            Return GetMaxSDWidthLine()
        End Function

        ''' <summary>
        ''' Chooses the height criterion by the same rule as GetCritWidth.
        ''' </summary>
        Friend Function GetCritHeight() As Single
            If Type = SolutionType.ColumnBased OrElse Type = SolutionType.FillColumn Then
                Return GetMaxSDHeightCol()
            End If

            Return GetMaxSDHeightLine()
        End Function

        ''' <summary>
        ''' Lines are stacked vertically, so the height to subtract from the container is the sum of
        ''' each line's tallest shape.
        ''' </summary>
        Friend Function GetVerticalSpacingForLineBasedSolution(marginMode As ArrangeMarginModes) As Single
            Dim totalLineHeight As Single
            For i = 0 To GetLineCount - 1
                totalLineHeight += GetLineMaxHeight(i)
            Next

            Return GetVerticalSpacing(marginMode, totalLineHeight, GetLineCount)
        End Function

        ''' <summary>
        ''' Each line is spaced on its own from its own shape count and summed widths, so lines with
        ''' different contents get different horizontal gaps.
        ''' </summary>
        Friend Function GetHorizontalSpacingForLineBasedSolution(lineNumber As Integer, marginMode As ArrangeMarginModes) As Single
            Dim numberOfColumn As Integer = Shapes(lineNumber).Count
            Dim totalLineWidth As Single = GetLineTotalWidth(lineNumber)

            Return GetHorizontalSpacing(marginMode, totalLineWidth, numberOfColumn)

        End Function

        ''' <summary>
        ''' Every rectangle cell is as wide as the widest shape overall, so the occupied width is
        ''' that width times the column count; widest 100, 3 columns and a 600-wide container in
        ''' MarginsAuto give (600-300)/3 = 100.
        ''' </summary>
        Friend Function GetHorizontalSpacingForRectangleSolution(marginMode As ArrangeMarginModes) As Single
            Dim totalLineWidth As Single = ColumnWidth() * GetColumnCount
            Dim numberOfColumn As Integer = GetColumnCount()

            Return GetHorizontalSpacing(marginMode, totalLineWidth, numberOfColumn)
        End Function

        ''' <summary>
        ''' Rectangle cells share one width: the X component of the overall maximum dimension.
        ''' </summary>
        Private Function ColumnWidth() As Single
            Return GetShapesMaxDimension().X
        End Function

        ''' <summary>
        ''' Uses one uniform row height, the tallest shape overall, times the line count.
        ''' </summary>
        Friend Function GetVerticalSpacingForRectangleSolution(marginMode As ArrangeMarginModes) As Single
            Dim totalLineHeight As Single = GetLineMaxHeight() * GetLineCount()
            Dim numberOfLines As Integer = GetLineCount()

            Return GetVerticalSpacing(marginMode, totalLineHeight, numberOfLines)
        End Function

        ''' <summary>
        ''' This parameterless overload returns the tallest shape in the whole grid, unlike the
        ''' per-line overload below.
        ''' </summary>
        Private Function GetLineMaxHeight() As Single
            Return GetShapesMaxDimension().Y
        End Function

        ''' <summary>
        ''' The column height sums only the shapes present in that column, and the gap count comes
        ''' from lines whose wrapper holds a shape.
        ''' </summary>
        Friend Function GetVerticalSpacingForColumnBasedSolution(columnNumber As Integer, marginMode As ArrangeMarginModes) As Single
            Dim totalColumnHeight As Single = 0
            Dim numberOfLines As Integer

            For Each line In Shapes
                If line.Count > columnNumber Then
                    totalColumnHeight += line(columnNumber).Size.Height
                End If
            Next

            numberOfLines = GetNumberOfLinesInColumn(columnNumber)

            Return GetVerticalSpacing(marginMode, totalColumnHeight, numberOfLines)
        End Function

        ''' <summary>
        ''' MarginsAuto splits the leftover height into n gaps, and the top-margin helper places
        ''' half a gap before the first shape, which leaves half a gap after the last. MarginsText
        ''' subtracts the text margins and uses n-1 gaps between shapes. Any other mode uses n-1
        ''' gaps with shapes flush to the container edges. Height 540, total 300 and 3 lines give 80
        ''' in Auto mode (40 above, 80 between, 40 below) or 120 otherwise.
        ''' </summary>
        Private Function GetVerticalSpacing(marginMode As ArrangeMarginModes, totalColumnHeight As Single, numberOfLines As Integer) As Single
            Select Case marginMode
                Case ArrangeMarginModes.MarginsAuto
                    Return (Container.Height - totalColumnHeight) / numberOfLines
                Case ArrangeMarginModes.MarginsText
                    Return (Container.Height - Container.TextMarginTop - Container.TextMarginBottom - totalColumnHeight) / (numberOfLines - 1)
            End Select
            Return (Container.Height - totalColumnHeight) / (numberOfLines - 1)
        End Function

        ''' <summary>
        ''' Sums the widest shape of each column over the columns of the first line, while the gap
        ''' count uses the longest line.
        ''' </summary>
        Friend Function GetHorizontalSpacingForColumnBasedSolution(marginMode As ArrangeMarginModes) As Single
            Dim totalLineWidth As Single = 0
            Dim numberOfColumn As Integer

            For i = 0 To Shapes.First().Count - 1
                totalLineWidth += GetColumnMaxWidth(i)
            Next

            numberOfColumn = GetColumnCount()

            Return GetHorizontalSpacing(marginMode, totalLineWidth, numberOfColumn)
        End Function

        ''' <summary>
        ''' Horizontal counterpart of GetVerticalSpacing, with the same three modes: n gaps with
        ''' half-gap edges, text margins with n-1 gaps, or flush with n-1 gaps.
        ''' </summary>
        Private Function GetHorizontalSpacing(marginMode As ArrangeMarginModes, totalLineWidth As Single, numberOfColumns As Integer) As Single
            Select Case marginMode
                Case ArrangeMarginModes.MarginsAuto
                    Return (Container.Width - totalLineWidth) / numberOfColumns
                Case ArrangeMarginModes.MarginsText
                    Return (Container.Width - totalLineWidth - Container.TextMarginLeft - Container.TextMarginRight) / (numberOfColumns - 1)
            End Select
            Return (Container.Width - totalLineWidth) / (numberOfColumns - 1)
        End Function

        ''' <summary>
        ''' Returns 0 for a line index out of range or an empty line rather than throwing.
        ''' </summary>
        Private Function GetLineTotalWidth(lineNumber As Integer) As Single
            Dim totalWidth As Single = 0

            If Shapes.Count > lineNumber AndAlso Shapes(lineNumber).Count > 0 Then
                For Each shape In Shapes(lineNumber)
                    totalWidth += shape.Size.Width
                Next
            End If

            Return totalWidth
        End Function


        ''' <summary>
        ''' Widest shape in the line, or 0 when the line is missing or empty.
        ''' </summary>
        Private Function GetLineMaxWidth(lineNumber As Integer) As Single
            Dim maxWidth As Single = 0

            If Shapes.Count > lineNumber AndAlso Shapes(lineNumber).Count > 0 Then
                For Each shape In Shapes(lineNumber)
                    If shape.Size.Width > maxWidth Then
                        maxWidth = shape.Size.Width
                    End If
                Next
            End If

            Return maxWidth
        End Function

        ''' <summary>
        ''' Tallest shape in the line, or 0 when the line is missing or empty; the layout uses it as
        ''' the line's row height.
        ''' </summary>
        Private Function GetLineMaxHeight(lineNumber As Integer) As Single
            Dim maxHeight As Single = 0

            If Shapes.Count > lineNumber AndAlso Shapes(lineNumber).Count > 0 Then
                For Each shape In Shapes(lineNumber)
                    If shape.Size.Height > maxHeight Then
                        maxHeight = shape.Size.Height
                    End If
                Next
            End If

            Return maxHeight
        End Function

        ''' <summary>
        ''' Sums heights over the lines that reach colNumber; shorter lines are skipped.
        ''' </summary>
        Private Function GetColumnTotalHeight(colNumber As Integer) As Single
            Dim totalHeight As Single = 0

            If Shapes.Count > 0 Then
                For Each line In Shapes
                    If line.Count > colNumber Then
                        totalHeight += line(colNumber).Size.Height
                    End If
                Next
            End If

            Return totalHeight
        End Function

        ''' <summary>
        ''' Widest shape in the column, skipping lines too short to have that column; the layout
        ''' uses it as the column's width.
        ''' </summary>
        Private Function GetColumnMaxWidth(colNumber As Integer) As Single
            Dim maxWidth As Single = 0

            If Shapes.Count > 0 Then
                For Each line In Shapes
                    If line.Count > colNumber AndAlso line(colNumber).Size.Width > maxWidth Then
                        maxWidth = line(colNumber).Size.Width

                    End If
                Next
            End If

            Return maxWidth
        End Function

        ''' <summary>
        ''' Tallest shape in the column, skipping lines too short to have that column; 0 when no
        ''' line reaches it.
        ''' </summary>
        Private Function GetColumnMaxHeight(colNumber As Integer) As Single
            Dim maxHeight As Single = 0

            If Shapes.Count > 0 Then
                For Each line In Shapes
                    If line.Count > colNumber AndAlso line(colNumber).Size.Height > maxHeight Then
                        maxHeight = line(colNumber).Size.Height
                    End If
                Next
            End If

            Return maxHeight
        End Function

        ''' <summary>
        ''' Packs the overall widest width into X and the tallest height into Y, giving the uniform
        ''' cell size for the rectangle layout; both are 0 when there are no shapes.
        ''' </summary>
        Private Function GetShapesMaxDimension() As PointF
            Dim maxWidth As Single = 0
            Dim maxHeight As Single = 0

            For Each line In Shapes
                For Each shape In line
                    If shape.Size.Width > maxWidth Then
                        maxWidth = shape.Size.Width
                    End If
                    If shape.Size.Height > maxHeight Then
                        maxHeight = shape.Size.Height
                    End If
                Next
            Next

            Return New PointF(maxWidth, maxHeight)
        End Function

        ''' <summary>
        ''' Changing the z-order before moving anything means the stacking order follows the list
        ''' order, whatever the layout type.
        ''' </summary>
        Friend Sub Apply(center As Boolean, marginMode As ArrangeMarginModes) _
            Implements ISolution.Apply
            ' Bring shapes to front
            BringShapesToFront()

            ApplySolution(center, marginMode)
        End Sub

        ''' <summary>
        ''' Brings each shape to the front in grid order, so the last shape in the last line ends up
        ''' on top; wrappers without a shape are skipped.
        ''' </summary>
        Private Sub BringShapesToFront()
            For Each line In Shapes
                For Each shape In line
                    If shape.Shape IsNot Nothing Then
                        shape.Shape.ZOrder(MsoZOrderCmd.msoBringToFront)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Routes each solution type to its layout; the Fill variants share the layout of their
        ''' base type, and an unknown type throws InvalidEnumArgumentException.
        ''' </summary>
        Private Sub ApplySolution(center As Boolean, marginMode As ArrangeMarginModes)
            Select Case Type
                Case SolutionType.RectangleBased
                    ApplyRectangleSolution(center, marginMode)
                    Exit Select
                Case SolutionType.LineBased, SolutionType.FillLine
                    ApplyLineBasedSolution(center, marginMode)
                    Exit Select
                Case SolutionType.ColumnBased, SolutionType.FillColumn
                    ApplyColumnBasedSolution(center, marginMode)
                    Exit Select
                Case SolutionType.Original
                    ApplyOriginalSolution()
                    Exit Select
                Case Else
                    Throw New InvalidEnumArgumentException("Type")
            End Select
        End Sub

        ''' <summary>
        ''' Lays out a uniform grid: each step moves by the overall maximum shape size plus the
        ''' spacing, and X goes back to the container's left edge, plus margin, for every line.
        ''' </summary>
        Private Sub ApplyRectangleSolution(center As Boolean, marginMode As ArrangeMarginModes)
            Dim horizontalSpacing As Single = GetHorizontalSpacingForRectangleSolution(marginMode)
            Dim verticalSpacing As Single = GetVerticalSpacingForRectangleSolution(marginMode)
            Dim maxShapeArea As PointF = GetShapesMaxDimension()
            Dim position As New PointF
            position.Y = Container.Top

            ' PointF is a structure passed ByRef here, so the helper shifts this local position in
            ' place.
            AddTopContainerMargin(marginMode, position, verticalSpacing)

            For Each line In Shapes
                position.X = Container.Left

                AddLeftContainerMargin(marginMode, position, horizontalSpacing)

                For Each shape In line
                    ' The position is passed by value, so drawing cannot change the running
                    ' position; the loop advances it afterwards.
                    DrawShapeForRectangleSolution(position, center, shape, maxShapeArea)

                    position.X = position.X + (maxShapeArea.X + horizontalSpacing)
                Next

                position.Y = position.Y + (maxShapeArea.Y + verticalSpacing)

            Next
        End Sub

        ''' <summary>
        ''' When centering, the shape sits in the middle of its cell: a 60x40 shape in a 100x80 cell
        ''' is offset by 20 on each axis. Without centering, a lone 1x1 solution goes to the
        ''' container's top-left corner, ignoring any margin offset.
        ''' </summary>
        Private Sub DrawShapeForRectangleSolution(position As PointF, center As Boolean, sh As ShapeSizeAndPositionWrapper, maxShapeArea As PointF)
            If center Then
                sh.Shape.Left = position.X + (maxShapeArea.X - sh.Size.Width) / 2
                sh.Shape.Top = position.Y + (maxShapeArea.Y - sh.Size.Height) / 2
            Else
                If (GetLineCount = 1 AndAlso GetColumnCount = 1) Then
                    sh.Shape.Left = Container.Left
                    sh.Shape.Top = Container.Top
                Else
                    sh.Shape.Left = position.X
                    sh.Shape.Top = position.Y
                End If
            End If
        End Sub

        ''' <summary>
        ''' Auto mode starts half a gap in so the leftover space splits evenly at both ends; text
        ''' mode starts at the left text margin; any other mode stays flush with the container edge.
        ''' </summary>
        Private Sub AddLeftContainerMargin(marginMode As ArrangeMarginModes, ByRef position As PointF, horizontalSpacing As Single)
            Select Case marginMode
                Case ArrangeMarginModes.MarginsAuto
                    position.X += horizontalSpacing / 2
                Case ArrangeMarginModes.MarginsText
                    position.X += Container.TextMarginLeft
            End Select
        End Sub

        ''' <summary>
        ''' Vertical counterpart of AddLeftContainerMargin: half a gap in Auto mode, the top text
        ''' margin in text mode, flush otherwise.
        ''' </summary>
        Private Sub AddTopContainerMargin(marginMode As ArrangeMarginModes, ByRef position As PointF, verticalSpacing As Single)
            Select Case marginMode
                Case ArrangeMarginModes.MarginsAuto
                    position.Y += verticalSpacing / 2
                Case ArrangeMarginModes.MarginsText
                    position.Y += Container.TextMarginTop
            End Select
        End Sub

        ''' <summary>
        ''' Works column by column from left to right. Each column computes its own vertical spacing
        ''' and restarts Y at the top. X advances by that column's widest shape plus the shared
        ''' horizontal spacing, and lines too short for a column are skipped.
        ''' </summary>
        Private Sub ApplyColumnBasedSolution(center As Boolean, marginMode As ArrangeMarginModes)
            Dim horizontalSpacing As Single = GetHorizontalSpacingForColumnBasedSolution(marginMode)
            Dim verticalSpacing As Single
            Dim position As New PointF

            position.X = Container.Left

            AddLeftContainerMargin(marginMode, position, horizontalSpacing)

            For c = 0 To GetColumnCount - 1
                verticalSpacing = GetVerticalSpacingForColumnBasedSolution(c, marginMode)

                position.Y = Container.Top

                AddTopContainerMargin(marginMode, position, verticalSpacing)

                For l = 0 To GetLineCount - 1
                    If Shapes(l).Count > c Then

                        Dim shape = Shapes(l)(c)
                        DrawShapeForColumnBasedSolution(position, shape, center, c)

                        ' Y advances by this shape's own height rather than by a uniform cell, so
                        ' shapes in a column sit back to back with equal gaps.
                        position.Y = position.Y + (shape.Size.Height + verticalSpacing)
                    End If
                Next
                position.X = position.X + (GetColumnMaxWidth(c) + horizontalSpacing)
            Next
        End Sub

        ''' <summary>
        ''' Centering is horizontal only, within the column's widest shape; wrappers without a shape
        ''' leave the position untouched.
        ''' </summary>
        Private Sub DrawShapeForColumnBasedSolution(position As PointF, sh As ShapeSizeAndPositionWrapper, center As Boolean, column As Integer)
            If sh.Shape IsNot Nothing Then
                If center Then
                    sh.Shape.Left = position.X + (GetColumnMaxWidth(column) - sh.Size.Width) / 2
                    sh.Shape.Top = position.Y
                Else
                    sh.Shape.Left = position.X
                    sh.Shape.Top = position.Y
                End If
            End If
        End Sub

        ''' <summary>
        ''' Mirror of the column layout: one vertical spacing for all lines, but horizontal spacing
        ''' recomputed per line, and Y advancing by each line's tallest shape.
        ''' </summary>
        Private Sub ApplyLineBasedSolution(center As Boolean, marginMode As ArrangeMarginModes)
            Dim verticalSpacing As Single = GetVerticalSpacingForLineBasedSolution(marginMode)
            Dim horizontalSpacing As Single
            Dim position As New PointF

            position.Y = Container.Top

            AddTopContainerMargin(marginMode, position, verticalSpacing)

            For Each line In Shapes
                ' IndexOf finds the current line by reference equality, doing a linear search on
                ' every call.
                horizontalSpacing = GetHorizontalSpacingForLineBasedSolution(Shapes.IndexOf(line), marginMode)

                position.X = Container.Left

                AddLeftContainerMargin(marginMode, position, horizontalSpacing)

                For Each shape In line

                    DrawShapeForLineBasedSolution(position, line, center, shape)

                    position.X = position.X + (shape.Size.Width + horizontalSpacing)
                Next

                ' Advancing by the line's tallest shape keeps shorter shapes in the line from
                ' overlapping the next line.
                position.Y = position.Y + (GetLineMaxHeight(Shapes.IndexOf(line)) + verticalSpacing)
            Next
        End Sub

        ''' <summary>
        ''' Centering is vertical only, within the line's tallest shape, because the horizontal
        ''' position is already set by the running X.
        ''' </summary>
        Private Sub DrawShapeForLineBasedSolution(position As PointF, line As List(Of ShapeSizeAndPositionWrapper), center As Boolean, shW As ShapeSizeAndPositionWrapper)
            If center Then
                shW.Shape.Left = position.X
                shW.Shape.Top = position.Y + (GetLineMaxHeight(Shapes.IndexOf(line)) - shW.Size.Height) / 2
            Else
                shW.Shape.Left = position.X
                shW.Shape.Top = position.Y
            End If
        End Sub

        ''' <summary>
        ''' Each wrapper reapplies its stored position, so container, margins and centering play no
        ''' part here.
        ''' </summary>
        Private Sub ApplyOriginalSolution()
            For Each line In Shapes
                For Each shape In line
                    shape.AppyPosition()
                Next
            Next
        End Sub
    End Class

End Namespace
