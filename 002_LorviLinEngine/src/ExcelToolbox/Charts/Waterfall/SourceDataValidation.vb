' Checks whether an Excel selection can feed a simple or stacked waterfall chart, and splits it
' into label, series-name, value and title ranges. The shape checks look only at areas, rows,
' columns and cell counts. Each returns a success flag and a user message, which is empty on
' success. The content checks then test the values in the data part. GetLabelDataSeriesAndTitle
' chooses a split with IsStackedWaterfall, so any selection of at least three rows and three
' columns is split as stacked.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Charts.Waterfall

    Friend Class SourceDataValidation
        ''' <summary>
        ''' Upper limit on data series, counted as the selected columns minus the first one.
        ''' </summary>
        Private Const MaxSeriesNumberForStackedWaterfall As Integer = 10

        Public Shared Function IsRangeValidForWaterfallCreation(sourceRange As MsExcel.Range) _
            As (Boolean, String)
            ' Only a single contiguous area is accepted, so the Rows and Columns below describe
            ' one block.
            If sourceRange.Areas.Count > 1 Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallMultiSelection)
            End If

            Dim fullColumns As MsExcel.Range = sourceRange.Columns
            Dim fullRows As MsExcel.Range = sourceRange.Rows

            ' Accepts two shapes: one or two columns with at least three rows, or one to three
            ' rows with at least three columns. A 6x2 block passes the first test and a 3x5 block
            ' the second; a 4x4 block fails both and gets the too-large message.
            If ((fullColumns.Count = 1 OrElse fullColumns.Count = 2) AndAlso fullRows.Count > 2) _
                OrElse (fullRows.Count >= 1 AndAlso fullRows.Count <= 3 AndAlso fullColumns.Count > 2) Then
                Return (True, "")
            ElseIf fullRows.Count > 3 AndAlso fullColumns.Count > 3 Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionLarge)
            ElseIf sourceRange.Cells.Count < 3 Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionInsufficientCells)
            Else
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionSmall)
            End If
        End Function

        Public Shared Function IsRangeValidForOldStackedWaterfallCreation(sourceRange As MsExcel.Range) _
            As (Boolean, String)
            If sourceRange.Areas.Count > 1 Then
                Return (False, Messages.Instance.CustomCharts.WrongStackedWaterfallMultiSelection)
            End If

            Dim fullColumns As MsExcel.Range = sourceRange.Columns
            Dim fullRows As MsExcel.Range = sourceRange.Rows

            ' Needs a header row plus at least two more rows, and at least two columns. A 5x12
            ' block gives 11 series and is rejected for too much data.
            If fullRows.Count >= 3 AndAlso fullColumns.Count >= 2 Then
                If fullColumns.Count - 1 <= MaxSeriesNumberForStackedWaterfall Then
                    Return (True, "")
                Else
                    Return (False, Messages.Instance.CustomCharts.WrongStackedWaterfallSelectionTooMuchData)
                End If
            Else
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionSmall)
            End If
        End Function

        Public Shared Function IsRangeValidForSomeKindOfWaterfall(sourceRange As MsExcel.Range) _
            As (Boolean, String)
            ' Cell count is tested before the area count, so a tiny selection gets the
            ' insufficient-cells message first.
            If sourceRange.Cells.Count <= 2 Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionInsufficientCells)
            End If

            Dim fullRows As MsExcel.Range = sourceRange.Rows
            Dim fullColumns As MsExcel.Range = sourceRange.Columns

            If sourceRange.Areas.Count >= 2 Then
                Return (False, Messages.Instance.CustomCharts.WrongStackedWaterfallMultiSelection)
            End If

            If fullRows.Count <= 2 AndAlso fullColumns.Count <= 2 Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionSmall)
            End If

            Dim numberOfSeries As Integer = fullColumns.Count - 1
            ' Series are all columns but the first. Even a single-row selection of 12 columns
            ' gives 11 series and is rejected here.
            If numberOfSeries > MaxSeriesNumberForStackedWaterfall Then
                Return (False, Messages.Instance.CustomCharts.WrongStackedWaterfallSelectionTooMuchData)
            ElseIf fullRows.Count = 3 AndAlso fullColumns.Count >= 3 Then
                Return (False,
                        Messages.Instance.CustomCharts.WrongStackedWaterfall3Rows3Columns)
            Else
                Return (True, String.Empty)
            End If
        End Function

        Public Shared Function GetWaterfallLabelDataAndTitle(sourceRange As MsExcel.Range) _
            As (MsExcel.Range, MsExcel.Range, MsExcel.Range)
            Dim labelRange As MsExcel.Range = Nothing

            Dim titleRange As MsExcel.Range = Charting.FindChartTitleRange(sourceRange,
                                                                         sourceRange.Rows.Count = 2)
            Dim labelDataRange As MsExcel.Range = sourceRange

            ' The top row is dropped only when a title was found and more than three rows are
            ' selected. With a title, A1:B6 is resized to five rows and shifted down one, giving
            ' A2:B6.
            If titleRange IsNot Nothing AndAlso sourceRange.Rows.CountLarge > 3 Then
                labelDataRange = sourceRange.Resize(sourceRange.Rows.Count - 1).Offset(1)
            End If

            Dim valueRange As MsExcel.Range

            ' Two rows take precedence over two columns, so a 2x2 block is read row by row. Any
            ' other shape returns the whole block as values and Nothing as labels.
            If labelDataRange.Rows.Count = 2 Then
                valueRange = labelDataRange.Rows(2)
                labelRange = labelDataRange.Rows(1)
            ElseIf labelDataRange.Columns.Count = 2 Then
                valueRange = labelDataRange.Columns(2)
                labelRange = labelDataRange.Columns(1)
            Else
                valueRange = labelDataRange
            End If

            Return (labelRange, valueRange, titleRange)
        End Function

        Public Shared Function GetStackedWaterfallLabelDataAndTitle(sourceRange As MsExcel.Range) _
            As (MsExcel.Range, MsExcel.Range, MsExcel.Range, MsExcel.Range)
            Dim titleRange As MsExcel.Range = Charting.FindChartTitleRange(sourceRange, True)

            Dim labelDataRange As MsExcel.Range = sourceRange

            If titleRange IsNot Nothing Then
                ' Unlike the simple split, a found title strips the top row whatever the height.
                labelDataRange = sourceRange.Resize(sourceRange.Rows.Count - 1).Offset(1)
            End If

            Dim rowsCount As Integer = labelDataRange.Rows.Count - 1
            Dim colsCount As Integer = labelDataRange.Columns.Count - 1

            ' The first column below the header holds labels, the header row right of the corner
            ' holds series names, and the rest holds values. For A1:D5 without a title, this gives
            ' labels A2:A5, series names B1:D1 and values B2:D5.
            Dim labelRange As MsExcel.Range = labelDataRange.Columns(1).Resize(rowsCount).Offset(1)
            Dim seriesNameRange As MsExcel.Range = labelDataRange.Rows(1).Resize(, colsCount).Offset(0, 1)

            Dim valueRange As MsExcel.Range = labelDataRange.Resize(rowsCount, colsCount).Offset(1, 1)

            Return (labelRange, seriesNameRange, valueRange, titleRange)
        End Function

        Public Shared Function GetLabelDataSeriesAndTitle(sourceRange As MsExcel.Range) _
            As (MsExcel.Range, MsExcel.Range, MsExcel.Range, MsExcel.Range)
            If IsStackedWaterfall(sourceRange) Then
                Return GetStackedWaterfallLabelDataAndTitle(sourceRange)
            Else
                Dim data As (MsExcel.Range, MsExcel.Range, MsExcel.Range) =
                        GetWaterfallLabelDataAndTitle(sourceRange)
                ' The simple result is padded with Nothing for series names, so both paths return
                ' the same four-item tuple.
                Return (data.Item1, Nothing, data.Item2, data.Item3)
            End If
        End Function

        Public Shared Function IsStackedWaterfall(sourceRange As MsExcel.Range) As Boolean
            Return sourceRange.Rows.Count >= 3 AndAlso sourceRange.Columns.Count >= 3
        End Function

        Public Shared Function IsContentValidForWaterfallCreation(sourceRange As MsExcel.Range, dataSubRange As MsExcel.Range) _
            As (Boolean, String)
            If dataSubRange.Cells.Count > 100 Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionTooMuchData)
            End If

            ' MergeCells is DBNull when merged and unmerged cells are mixed and True when all are
            ' merged; both are refused.
            If TypeOf sourceRange.MergeCells Is DBNull OrElse CBool(sourceRange.MergeCells) Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionMerged)
            End If

            Dim allNumericContent As Boolean = True
            ' Stops at the first cell the worksheet IsNumber function rejects.
            For Each cell As MsExcel.Range In dataSubRange.Cells
                If Not dataSubRange.Application.WorksheetFunction.IsNumber(cell.Value) Then
                    allNumericContent = False
                    Exit For
                End If
            Next

            If Not allNumericContent Then
                Return (False, Messages.Instance.CustomCharts.WrongWaterfallSelectionNumeric)
            End If

            Return (True, "")
        End Function

        Public Shared Function IsContentValidForOldStackedWaterfallCreation(sourceRange As MsExcel.Range,
                                                                            dataSubRange As MsExcel.Range) _
            As (Boolean, String)
            Dim validBase As (Boolean, String) = IsContentValidForWaterfallCreation(sourceRange, dataSubRange)
            If Not validBase.Item1 Then
                Return validBase
            End If

            Dim rowsNumber As Integer = dataSubRange.Rows.Count
            Dim colsNumber As Integer = dataSubRange.Columns.Count

            Dim allValid As Boolean = True

            ' Rows must not mix signs. Here negative counts empty or zero cells, so colsNumber -
            ' negative is the nonzero count. A row with any positive value must therefore have
            ' only positive nonzero values. With three columns, 5,0,3 gives 2 = 3-1 and is
            ' accepted; 5,-2,3 gives 2 against 3 and is rejected; -1,-2,0 has no positive value
            ' and is accepted.
            For rowI As Integer = 1 To rowsNumber
                Dim positive As Integer = 0
                Dim negative As Integer = 0

                For Each cell As MsExcel.Range In dataSubRange.Rows(rowI).Cells
                    positive += If(cell.Value IsNot Nothing AndAlso CDec(cell.Value) > 0, 1, 0)
                    negative += If(cell.Value IsNot Nothing AndAlso CDec(cell.Value) <> 0, 0, 1)
                Next

                If positive <> 0 AndAlso positive <> colsNumber - negative Then
                    allValid = False
                    Exit For
                End If
            Next

            If Not allValid Then
                Return (False, Messages.Instance.CustomCharts.WrongStackedWaterfallSignMismatched)
            End If

            Return (True, "")
        End Function
    End Class

End Namespace
