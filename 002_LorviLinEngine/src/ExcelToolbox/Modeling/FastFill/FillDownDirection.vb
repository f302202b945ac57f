Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.FastFill
    ''' <summary>
    ''' Fills the first row of the selection down, as far as the data of the columns beside it go:
    ''' the columns to the left precede it, those to the right follow it.
    ''' </summary>
    Public Class FillDownDirection
        Inherits FillDirectionBase
        Implements IFillDirection

        Public ReadOnly Property FillDirection As XlDirection = XlDirection.xlDown Implements IFillDirection.FillDirection
        Public ReadOnly Property PrecedingRangeDirection As XlDirection = XlDirection.xlToLeft Implements IFillDirection.PrecedingRangeDirection
        Public ReadOnly Property NextRangeDirection As XlDirection = XlDirection.xlToRight Implements IFillDirection.NextRangeDirection

        Public Sub FillSelectedRange(selectedRange As Range) Implements IFillDirection.FillSelectedRange
            selectedRange.FillDown()
        End Sub

        Public Function ResizeRangeForFilling(selectedRange As Range, length As Integer) As Range Implements IFillDirection.ResizeRangeForFilling
            Return selectedRange.Resize(length)
        End Function

        Public Function GetOffsettedRange(selectedRange As Range, offset As Integer) As Range Implements IFillDirection.GetOffsettedRange
            Return selectedRange.Offset(offset, 0)
        End Function

        Public Function GetLongitudinalRange(selectedRange As Range) As Range Implements IFillDirection.GetLongitudinalRange
            Return selectedRange.Rows
        End Function

        Public Function GetTransversalDistance(range1 As Range, range2 As Range) As Integer Implements IFillDirection.GetTransversalDistance
            Return Math.Abs(range1.Column - range2.Column)
        End Function

        Public Function GetAdjacentCell(selectedRange As Range, direction As XlDirection) As Range Implements IFillDirection.GetAdjacentCellIfNotEmpty
            Return GetAdjacentCellIfNotEmpty(selectedRange, direction)
        End Function

        Public Function GetFirstTransversalRange(selectedRange As Range) As Range Implements IFillDirection.GetFirstTransversalRange
            Return selectedRange.Cells(1, 1)
        End Function

        Public Function GetLastTransversalRange(selectedRange As Range) As Range Implements IFillDirection.GetLastTransversalRange
            Return selectedRange.Cells(1, selectedRange.Columns.Count)
        End Function
    End Class
End Namespace
