' Declares one fill direction for filling ranges. Three XlDirection values fix the fill axis and
' the neighbours before and after it. The helper methods resize, offset and measure ranges along
' that axis or across it.
Namespace ExcelToolbox.Modeling.FastFill
Public Interface IFillDirection
    ReadOnly Property FillDirection As Microsoft.Office.Interop.Excel.XlDirection
    ReadOnly Property PrecedingRangeDirection As Microsoft.Office.Interop.Excel.XlDirection
    ReadOnly Property NextRangeDirection As Microsoft.Office.Interop.Excel.XlDirection

    Sub FillSelectedRange(selectedRange As Microsoft.Office.Interop.Excel.Range)

    ''' <summary>
    ''' length is an Integer count, and the Range returned is derived from selectedRange.
    ''' </summary>
    Function ResizeRangeForFilling(selectedRange As Microsoft.Office.Interop.Excel.Range, length As Integer) As Microsoft.Office.Interop.Excel.Range

    Function GetOffsettedRange(selectedRange As Microsoft.Office.Interop.Excel.Range, offset As Integer) As Microsoft.Office.Interop.Excel.Range
    Function GetLongitudinalRange(selectedRange As Microsoft.Office.Interop.Excel.Range) As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Returns an Integer distance measured across the fill axis between the two ranges.
    ''' </summary>
    Function GetTransversalDistance(range1 As Microsoft.Office.Interop.Excel.Range, range2 As Microsoft.Office.Interop.Excel.Range) As Integer

    ''' <summary>
    ''' Returns a Range next to selectedRange in the given direction when that cell holds content.
    ''' </summary>
    Function GetAdjacentCellIfNotEmpty(selectedRange As Microsoft.Office.Interop.Excel.Range, direction As Microsoft.Office.Interop.Excel.XlDirection) As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' Together with GetLastTransversalRange, this gives the two ends of the selection across the
    ''' fill axis.
    ''' </summary>
    Function GetFirstTransversalRange(selectedRange As Microsoft.Office.Interop.Excel.Range) As Microsoft.Office.Interop.Excel.Range
    Function GetLastTransversalRange(selectedRange As Microsoft.Office.Interop.Excel.Range) As Microsoft.Office.Interop.Excel.Range
End Interface
End Namespace
