Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.FastFill
    ''' <summary>
    ''' Fills the first column of the selection to the right, as far as the data of the rows beside
    ''' it go: the rows above precede it, those below follow it.
    ''' </summary>
    Public Class FillRightDirection
        Inherits FillDirectionBase
        Implements IFillDirection

        Public ReadOnly Property FillDirection As XlDirection = XlDirection.xlToRight Implements IFillDirection.FillDirection
        Public ReadOnly Property PrecedingRangeDirection As XlDirection = XlDirection.xlUp Implements IFillDirection.PrecedingRangeDirection
        Public ReadOnly Property NextRangeDirection As XlDirection = XlDirection.xlDown Implements IFillDirection.NextRangeDirection

        Public Sub FillSelectedRange(selectedRange As Range) Implements IFillDirection.FillSelectedRange
            selectedRange.FillRight()
        End Sub

        Public Function ResizeRangeForFilling(selectedRange As Range, length As Integer) As Range Implements IFillDirection.ResizeRangeForFilling
            Return selectedRange.Resize(, length)
        End Function

        Public Function GetOffsettedRange(selectedRange As Range, offset As Integer) As Range Implements IFillDirection.GetOffsettedRange
            Return selectedRange.Offset(0, offset)
        End Function

        Public Function GetLongitudinalRange(selectedRange As Range) As Range Implements IFillDirection.GetLongitudinalRange
            Return selectedRange.Columns
        End Function

        Public Function GetTransversalDistance(range1 As Range, range2 As Range) As Integer Implements IFillDirection.GetTransversalDistance
            Return Math.Abs(range1.Row - range2.Row)
        End Function

        Public Function GetAdjacentCell(selectedRange As Range, direction As XlDirection) As Range Implements IFillDirection.GetAdjacentCellIfNotEmpty
            Return GetAdjacentCellIfNotEmpty(selectedRange, direction)
        End Function

        Public Function GetFirstTransversalRange(selectedRange As Range) As Range Implements IFillDirection.GetFirstTransversalRange
            Return selectedRange.Cells(1, 1)
        End Function

        Public Function GetLastTransversalRange(selectedRange As Range) As Range Implements IFillDirection.GetLastTransversalRange
            Return selectedRange.Cells(selectedRange.Rows.Count, 1)
        End Function
    End Class
End Namespace
