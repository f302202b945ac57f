Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts.Waterfall
    ''' <summary>
    ''' Lays out the data of a simple waterfall on the workbook's hidden waterfall sheet, one row per
    ''' source value, as formulas that follow the source cells.
    ''' A value is a total when it equals the running total of what came before it (the first value
    ''' always is); any other value is a variation added to the running total. A variation's bar
    ''' runs from the running total before it to the one after it: the part above the x-axis and the
    ''' part below it are separate series, as are increases and decreases, and an invisible
    ''' supporting series lifts the bar to its place.
    ''' </summary>
    Friend NotInheritable Class HiddenSheetComputation

        ''' <summary>Two values closer than this count as equal when totals are recognised.</summary>
        Private Const Tolerance As String = "0.000001"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Writes the block for <paramref name="sourceData"/> below the blocks already there, and
        ''' returns its columns from "Intermediary results" to "Labels below" (the columns the chart
        ''' reads, 1 to 14), one row per source value.
        ''' </summary>
        Public Shared Function ComputeSourceData(sourceData As MsExcel.Range) As MsExcel.Range
            Dim workbook = DirectCast(sourceData.Worksheet.Parent, MsExcel.Workbook)
            Dim sheet As MsExcel.Worksheet = HiddenSheetCreation.GetOrCreateWaterfallSheet(workbook)
            Dim sourceCells = sourceData.Cells.Cast(Of MsExcel.Range)().ToList()

            ' Row 2 of columns M and N keeps the number of the last waterfall and the last row used.
            Dim waterfallNumber = CInt(sheet.Cells(2, 13).Value) + 1
            Dim firstRow = Math.Max(CInt(sheet.Cells(2, 14).Value), 2) + 1
            Dim lastRow = firstRow + sourceCells.Count - 1
            sheet.Cells(2, 13).Value = waterfallNumber
            sheet.Cells(2, 14).Value = lastRow

            For index = 0 To sourceCells.Count - 1
                WriteRow(sheet, firstRow + index, index = 0, waterfallNumber, sourceCells(index))
            Next

            Return sheet.Range(sheet.Cells(firstRow, 4), sheet.Cells(lastRow, 17))
        End Function

        Private Shared Sub WriteRow(sheet As MsExcel.Worksheet, row As Integer, isFirst As Boolean, waterfallNumber As Integer, sourceCell As MsExcel.Range)
            Dim previous = row - 1
            ' B: the source value; C: the running total after this row; D: the total, or empty.
            Dim value = $"B{row}"
            Dim before = $"C{previous}"
            Dim after = $"C{row}"
            Dim isVariation = $"D{row}="""""
            Dim low = $"MIN({before},{after})"
            Dim high = $"MAX({before},{after})"

            sheet.Cells(row, 1).Value = waterfallNumber
            sheet.Cells(row, 2).Formula = $"='{sourceCell.Worksheet.NameFormulaCompatible()}'!{sourceCell.Address()}"
            If isFirst Then
                sheet.Cells(row, 4).Formula = $"={value}"
                sheet.Cells(row, 3).Formula = $"={value}"
                For column = 5 To 9
                    sheet.Cells(row, column).Value = 0
                Next
            Else
                sheet.Cells(row, 4).Formula = $"=IF(ABS({value}-{before})<{Tolerance},{value},"""")"
                sheet.Cells(row, 3).Formula = $"=IF({isVariation},{before}+{value},{value})"
                ' E: support; F, G: increase above and below the axis; H, I: decrease above and below.
                sheet.Cells(row, 5).Formula = $"=IF({isVariation},IF({low}>=0,{low},IF({high}<=0,{high},0)),0)"
                sheet.Cells(row, 6).Formula = $"=IF(AND({isVariation},{value}>0),IF({low}>=0,{high}-{low},IF({high}<=0,0,{high})),0)"
                sheet.Cells(row, 7).Formula = $"=IF(AND({isVariation},{value}>0),IF({low}>=0,0,IF({high}<=0,{low}-{high},{low})),0)"
                sheet.Cells(row, 8).Formula = $"=IF(AND({isVariation},{value}<0),IF({low}>=0,{high}-{low},IF({high}<=0,0,{high})),0)"
                sheet.Cells(row, 9).Formula = $"=IF(AND({isVariation},{value}<0),IF({low}>=0,0,IF({high}<=0,{low}-{high},{low})),0)"
            End If
            ' J: where a label inside the bar sits; K: its text.
            sheet.Cells(row, 10).Formula = If(isFirst, $"={value}/2", $"=IF({isVariation},({before}+{after})/2,{value}/2)")
            sheet.Cells(row, 11).Formula = $"={value}"
            ' L: the value axis is left to Excel.
            sheet.Cells(row, 12).Value = 0
            ' O: where a label outside the bar sits, at the top of an increase or the bottom of a
            ' decrease; P, Q: the labels of increases and of decreases.
            sheet.Cells(row, 15).Formula = If(isFirst, $"={value}", $"=IF({value}>=0,{high},{low})")
            sheet.Cells(row, 16).Formula = If(isFirst, "=""""", $"=IF(AND({isVariation},{value}>0),{value},"""")")
            sheet.Cells(row, 17).Formula = If(isFirst, "=""""", $"=IF(AND({isVariation},{value}<0),{value},"""")")
            sheet.Range(sheet.Cells(row, 3), sheet.Cells(row, 17)).NumberFormat = sourceCell.NumberFormat
        End Sub
    End Class
End Namespace
