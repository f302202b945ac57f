Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.FastFill
    ''' <summary>What both fill directions share: reading the cell next to a range in a direction.</summary>
    Public MustInherit Class FillDirectionBase

        ''' <summary>
        ''' The cell next to the range's first cell in that direction, when it holds something;
        ''' Nothing when it is empty or lies outside the sheet.
        ''' </summary>
        Public Function GetAdjacentCellIfNotEmpty(selectedRange As Range, direction As XlDirection) As Range
            Dim rowOffset = If(direction = XlDirection.xlDown, 1, If(direction = XlDirection.xlUp, -1, 0))
            Dim columnOffset = If(direction = XlDirection.xlToRight, 1, If(direction = XlDirection.xlToLeft, -1, 0))
            Try
                Dim cell As Range = selectedRange.Cells(1, 1).Offset(rowOffset, columnOffset)
                Return If(cell.Value Is Nothing, Nothing, cell)
            Catch ex As Runtime.InteropServices.COMException
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
