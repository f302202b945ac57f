Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.FastFill
    ''' <summary>
    ''' What both fill directions share, told apart by whether the fill goes down: the filled
    ''' (longitudinal) axis is then the rows and the transversal one the columns; to the right, the
    ''' other way round.
    ''' </summary>
    Public MustInherit Class FillDirectionBase
        Implements IFillDirection

        Private ReadOnly _down As Boolean

        Protected Sub New(down As Boolean)
            _down = down
            FillDirection = If(down, XlDirection.xlDown, XlDirection.xlToRight)
            PrecedingRangeDirection = If(down, XlDirection.xlToLeft, XlDirection.xlUp)
            NextRangeDirection = If(down, XlDirection.xlToRight, XlDirection.xlDown)
        End Sub

        Public ReadOnly Property FillDirection As XlDirection Implements IFillDirection.FillDirection
        Public ReadOnly Property PrecedingRangeDirection As XlDirection Implements IFillDirection.PrecedingRangeDirection
        Public ReadOnly Property NextRangeDirection As XlDirection Implements IFillDirection.NextRangeDirection

        Public Sub FillSelectedRange(selectedRange As Range) Implements IFillDirection.FillSelectedRange
            If _down Then selectedRange.FillDown() Else selectedRange.FillRight()
        End Sub

        Public Function ResizeRangeForFilling(selectedRange As Range, length As Integer) As Range Implements IFillDirection.ResizeRangeForFilling
            Return If(_down, selectedRange.Resize(length), selectedRange.Resize(, length))
        End Function

        Public Function GetOffsettedRange(selectedRange As Range, offset As Integer) As Range Implements IFillDirection.GetOffsettedRange
            Return selectedRange.Offset(If(_down, offset, 0), If(_down, 0, offset))
        End Function

        Public Function GetLongitudinalRange(selectedRange As Range) As Range Implements IFillDirection.GetLongitudinalRange
            Return If(_down, selectedRange.Rows, selectedRange.Columns)
        End Function

        Public Function GetTransversalDistance(range1 As Range, range2 As Range) As Integer Implements IFillDirection.GetTransversalDistance
            Return If(_down, Math.Abs(range1.Column - range2.Column), Math.Abs(range1.Row - range2.Row))
        End Function

        ''' <summary>
        ''' The cell next to the range's first cell in that direction, when it holds something;
        ''' Nothing when it is empty or lies outside the sheet.
        ''' </summary>
        Public Function GetAdjacentCellIfNotEmpty(selectedRange As Range, direction As XlDirection) As Range Implements IFillDirection.GetAdjacentCellIfNotEmpty
            Dim rowOffset = If(direction = XlDirection.xlDown, 1, If(direction = XlDirection.xlUp, -1, 0))
            Dim columnOffset = If(direction = XlDirection.xlToRight, 1, If(direction = XlDirection.xlToLeft, -1, 0))
            Try
                Dim cell As Range = selectedRange.Cells(1, 1).Offset(rowOffset, columnOffset)
                Return If(cell.Value Is Nothing, Nothing, cell)
            Catch ex As Runtime.InteropServices.COMException
                Return Nothing
            End Try
        End Function

        Public Function GetFirstTransversalRange(selectedRange As Range) As Range Implements IFillDirection.GetFirstTransversalRange
            Return selectedRange.Cells(1, 1)
        End Function

        Public Function GetLastTransversalRange(selectedRange As Range) As Range Implements IFillDirection.GetLastTransversalRange
            Return If(_down, selectedRange.Cells(1, selectedRange.Columns.Count), selectedRange.Cells(selectedRange.Rows.Count, 1))
        End Function
    End Class
End Namespace
