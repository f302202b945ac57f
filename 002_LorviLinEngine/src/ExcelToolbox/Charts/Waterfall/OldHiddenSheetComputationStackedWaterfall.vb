Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts.Waterfall
    ''' <summary>
    ''' Lays out the data of an old stacked waterfall on the workbook's hidden stacked waterfall
    ''' sheet, as formulas that follow the source cells: one header row naming the series, then one
    ''' row per source row. A row is a total when its sum equals the running total before it (the
    ''' first row always is); any other row is a variation added to the running total. The bar of a
    ''' row stacks one segment per source column, from its lowest point upward.
    ''' Columns: A the chart id (first data row only), B the row's sum, C the running total after
    ''' the row, D the pillar (the total, or empty), E the invisible base, F and G where and what the
    ''' row's sum label shows, H and I where and what the running total label shows. Each source
    ''' column i then owns the five columns from 11 + (i - 1) * 5: its value, the start of its
    ''' segment, and the segment's parts above and below the x-axis (used when the bar crosses it)
    ''' and its labelled part (used when it does not).
    ''' </summary>
    Friend NotInheritable Class OldHiddenSheetComputationStackedWaterfall

        ''' <summary>Two values closer than this count as equal when totals are recognised.</summary>
        Private Const Tolerance As String = "0.000001"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Writes the block for <paramref name="sourceData"/> below the blocks already there, and
        ''' returns it from its header row, column A to the last labelled part.
        ''' </summary>
        Public Shared Function ComputeSourceData(sourceData As MsExcel.Range, sourceSeriesLabel As MsExcel.Range) As MsExcel.Range
            Dim workbook = DirectCast(sourceData.Worksheet.Parent, MsExcel.Workbook)
            Dim sheet As MsExcel.Worksheet = HiddenSheetCreation.GetOrCreateStackedWaterfallSheet(workbook)
            Dim rows = sourceData.Rows.Count
            Dim cols = sourceData.Columns.Count

            ' B1 keeps the next free line and E1 the number of the last waterfall.
            Dim headerRow = Math.Max(CInt(sheet.Cells(1, 2).Value), 2)
            Dim waterfallNumber = CInt(sheet.Cells(1, 5).Value) + 1
            sheet.Cells(1, 5).Value = waterfallNumber
            ' One empty row separates the blocks, so the ids in column A stay apart.
            sheet.Cells(1, 2).Value = headerRow + rows + 2

            WriteHeader(sheet, headerRow, cols, sourceSeriesLabel)
            sheet.Cells(headerRow + 1, 1).Value = waterfallNumber
            For j = 1 To rows
                WriteRow(sheet, headerRow + j, j = 1, sourceData.Rows(j))
            Next

            Return sheet.Range(sheet.Cells(headerRow, 1), sheet.Cells(headerRow + rows, 10 + cols * 5))
        End Function

        Private Shared Sub WriteHeader(sheet As MsExcel.Worksheet, row As Integer, cols As Integer, sourceSeriesLabel As MsExcel.Range)
            sheet.Cells(row, 2).Value = "Step"
            sheet.Cells(row, 3).Value = "Running total"
            sheet.Cells(row, 4).Value = "Pillars"
            sheet.Cells(row, 5).Value = "Supporting Values"
            sheet.Cells(row, 6).Value = "Step label positions"
            sheet.Cells(row, 7).Value = "Step labels"
            sheet.Cells(row, 8).Value = "Running total label positions"
            sheet.Cells(row, 9).Value = "Running total labels"
            For i = 1 To cols
                Dim first = 10 + (i - 1) * 5
                Dim name As String
                If sourceSeriesLabel IsNot Nothing Then
                    Dim labelCell As MsExcel.Range = sourceSeriesLabel.Cells(i)
                    name = $"'{labelCell.Worksheet.NameFormulaCompatible()}'!{labelCell.Address()}"
                Else
                    name = $"""Series {i}"""
                End If
                sheet.Cells(row, first + 1).Formula = $"={name}&"" value"""
                sheet.Cells(row, first + 2).Formula = $"={name}&"" start"""
                sheet.Cells(row, first + 3).Formula = $"={name}&"" above x-Axis"""
                sheet.Cells(row, first + 4).Formula = $"={name}&"" below x-Axis"""
                sheet.Cells(row, first + 5).Formula = $"={name}"
            Next
        End Sub

        Private Shared Sub WriteRow(sheet As MsExcel.Worksheet, row As Integer, isFirst As Boolean, sourceRow As MsExcel.Range)
            Dim cols = sourceRow.Cells.Count
            Dim valueCells As New List(Of String)
            For i = 1 To cols
                valueCells.Add(DirectCast(sheet.Cells(row, 11 + (i - 1) * 5), MsExcel.Range).Address(False, False))
            Next
            Dim values = String.Join(",", valueCells)
            Dim decreases = String.Join("+", valueCells.Select(Function(cell) $"MIN({cell},0)"))
            Dim increases = String.Join("+", valueCells.Select(Function(cell) $"MAX({cell},0)"))
            Dim before = $"C{row - 1}"
            Dim isVariation = $"D{row}="""""
            ' The bar runs from its base plus the decreases to its base plus the increases.
            Dim base = $"IF({isVariation},{before},0)"
            Dim low = $"({base}+{decreases})"
            Dim high = $"({base}+{increases})"

            sheet.Cells(row, 2).Formula = $"=SUM({values})"
            sheet.Cells(row, 4).Formula = If(isFirst, $"=B{row}", $"=IF(ABS(B{row}-{before})<{Tolerance},B{row},"""")")
            sheet.Cells(row, 3).Formula = $"=IF({isVariation},{before}+B{row},B{row})"
            ' A bar wholly above or below the x-axis floats on the base; one crossing it stands on
            ' the axis and is split in parts above and below it.
            sheet.Cells(row, 5).Formula = $"=IF({low}>=0,{low},IF({high}<=0,{high},0))"
            sheet.Cells(row, 6).Formula = $"=IF(B{row}>=0,{high},{low})"
            sheet.Cells(row, 7).Formula = $"=IF({isVariation},B{row},"""")"
            sheet.Cells(row, 8).Formula = $"=C{row}"
            sheet.Cells(row, 9).Formula = $"=IF({isVariation},C{row},"""")"

            For i = 1 To cols
                Dim first = 10 + (i - 1) * 5
                Dim sourceCell As MsExcel.Range = sourceRow.Cells(i)
                Dim value = valueCells(i - 1)
                Dim start = DirectCast(sheet.Cells(row, first + 2), MsExcel.Range).Address(False, False)
                Dim [end] = $"({start}+ABS({value}))"
                sheet.Cells(row, first + 1).Formula = $"='{sourceCell.Worksheet.NameFormulaCompatible()}'!{sourceCell.Address()}"
                If i = 1 Then
                    sheet.Cells(row, first + 2).Formula = $"={low}"
                Else
                    Dim previousStart = DirectCast(sheet.Cells(row, first - 3), MsExcel.Range).Address(False, False)
                    sheet.Cells(row, first + 2).Formula = $"={previousStart}+ABS({valueCells(i - 2)})"
                End If
                Dim crosses = $"AND({low}<0,{high}>0)"
                sheet.Cells(row, first + 3).Formula = $"=IF({crosses},MAX({[end]},0)-MAX({start},0),0)"
                sheet.Cells(row, first + 4).Formula = $"=IF({crosses},MIN({start},0)-MIN({[end]},0),0)"
                sheet.Cells(row, first + 5).Formula = $"=IF({crosses},0,IF({low}>=0,1,-1)*ABS({value}))"
            Next
            sheet.Range(sheet.Cells(row, 2), sheet.Cells(row, 10 + cols * 5)).NumberFormat = DirectCast(sourceRow.Cells(1), MsExcel.Range).NumberFormat
        End Sub
    End Class
End Namespace
