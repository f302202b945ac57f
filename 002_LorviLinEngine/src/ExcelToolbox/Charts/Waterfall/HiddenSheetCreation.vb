' Manages hidden worksheets that hold the intermediate data behind waterfall and stacked waterfall
' charts in a workbook. Each get-or-create function looks up the sheet under its current name,
' then under its older name, and only then builds a new hidden sheet with header labels and
' counter cells. The Clean subs read the chart IDs recorded in column A of a storage sheet and
' compare them with the IDs carried by chart type markers on the workbook's charts. They delete
' the row blocks of IDs that no chart carries, then reset the sheet's next-row counter past the
' remaining data.
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts.Waterfall
    Friend Class HiddenSheetCreation
        ''' <summary>
        ''' The lookup still accepts this name, so workbooks that already store data under it keep
        ''' using that sheet; new sheets are only ever created under WaterfallStorageSheetName.
        ''' </summary>
        Public Const OldWaterfallStorageSheetName As String = "Bf3p1"
        Public Const WaterfallStorageSheetName As String = "LORVILIN_Waterfall"

        ''' <summary>
        ''' Plays the same fallback role as OldWaterfallStorageSheetName, for stacked waterfall
        ''' storage.
        ''' </summary>
        Public Const OldStackedWaterfallStorageSheetName As String = "StBr3p1"
        Public Const StackedWaterfallStorageSheetName As String = "LORVILIN_StackedWaterfall"

        ''' <summary>
        ''' Worksheets(name) throws when the sheet is missing, so the nested Catch blocks form the
        ''' lookup chain: current name, then old name, then creation. DebuggerNonUserCode hides the
        ''' method from Just My Code debugging, so these expected exceptions do not interrupt a
        ''' session.
        ''' </summary>
        <DebuggerNonUserCode>
        Public Shared Function GetOrCreateWaterfallSheet(wb As MsExcel.Workbook) As MsExcel.Worksheet
            Try
                Return wb.Worksheets(WaterfallStorageSheetName)
            Catch
                Try
                    Return wb.Worksheets(OldWaterfallStorageSheetName)
                Catch
                    Return InsertWaterfallSheet(wb)
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Builds the waterfall storage sheet: it is appended after the last worksheet, gets header
        ''' labels in row 1 columns 1 to 17, and is then hidden. Row 2 columns 13 and 14 start the
        ''' counters at 0 and 1.
        ''' </summary>
        Private Shared Function InsertWaterfallSheet(wb As MsExcel.Workbook) As MsExcel.Worksheet
            Dim wss As MsExcel.Sheets = wb.Worksheets
            InsertWaterfallSheet = wss.Add(Type:=1)
            InsertWaterfallSheet.Name = WaterfallStorageSheetName
            ' Add places the sheet before the active sheet, so Move is what puts it last.
            InsertWaterfallSheet.Move(After:=wb.Worksheets(wb.Worksheets.Count))

            'WaterfallNumber
            InsertWaterfallSheet.Cells(1, 1) = "Waterfall Number"

            'BaseData
            InsertWaterfallSheet.Cells(1, 2) = "Base data"

            'CurrentTotal
            InsertWaterfallSheet.Cells(1, 3) = "Current total"

            'Resultats intermediaires
            InsertWaterfallSheet.Cells(1, 4) = "Intermediary results"

            'Data support
            InsertWaterfallSheet.Cells(1, 5) = "Support data"

            'PositiveDataAbove
            InsertWaterfallSheet.Cells(1, 6) = "Positive data above"

            'PositiveDataBelow
            InsertWaterfallSheet.Cells(1, 7) = "Positive data below"

            'NegativeDataAbove
            InsertWaterfallSheet.Cells(1, 8) = "Negative data above"

            'NegativeDataBelow
            InsertWaterfallSheet.Cells(1, 9) = "Negative data below"

            'Label position
            InsertWaterfallSheet.Cells(1, 10) = "Label positions"

            'Label text
            InsertWaterfallSheet.Cells(1, 11) = "Label text"

            'Label yaxis min value
            InsertWaterfallSheet.Cells(1, 12) = "Y-axis min value (or max value if negative)"

            'Waterfall number
            InsertWaterfallSheet.Cells(1, 13) = "Current waterfall number"

            'Line number
            InsertWaterfallSheet.Cells(1, 14) = "Current line number"

            'Label current position
            InsertWaterfallSheet.Cells(1, 15) = "Labels positions when displayed outside the bars"

            'Labels above
            InsertWaterfallSheet.Cells(1, 16) = "Labels above"

            'Labels below
            InsertWaterfallSheet.Cells(1, 17) = "Labels below"

            'Waterfall value
            InsertWaterfallSheet.Cells(2, 13).NumberFormat = "0.00"
            InsertWaterfallSheet.Cells(2, 13).value = 0

            'Line number value
            InsertWaterfallSheet.Cells(2, 14).NumberFormat = "0.00"
            ' CleanWaterfallSheet later overwrites this cell with the next free row after removing
            ' orphaned data.
            InsertWaterfallSheet.Cells(2, 14).value = 1

            'hide sheet
            InsertWaterfallSheet.Visible = MsExcel.XlSheetVisibility.xlSheetHidden

        End Function

        ''' <summary>
        ''' Uses the same three-step lookup as GetOrCreateWaterfallSheet, for the stacked waterfall
        ''' storage sheet.
        ''' </summary>
        <DebuggerNonUserCode>
        Public Shared Function GetOrCreateStackedWaterfallSheet(wb As MsExcel.Workbook) As MsExcel.Worksheet
            Try
                Return wb.Worksheets(StackedWaterfallStorageSheetName)
            Catch
                Try
                    Return wb.Worksheets(OldStackedWaterfallStorageSheetName)
                Catch
                    Return InsertStackedWaterfallSheet(wb)
                End Try
            End Try
        End Function

        Private Shared Function InsertStackedWaterfallSheet(wb As MsExcel.Workbook) As MsExcel.Worksheet
            ' Adding a worksheet makes it the active sheet, so the previously active worksheet is
            ' captured here and reactivated once the new sheet is hidden.
            Dim wAt = wb.TryGetActiveWorksheet()

            InsertStackedWaterfallSheet = wb.Worksheets.Add(Type:=1)
            InsertStackedWaterfallSheet.Name = StackedWaterfallStorageSheetName
            InsertStackedWaterfallSheet.Move(After:=wb.Worksheets(wb.Worksheets.Count))

            'Ligne courante
            InsertStackedWaterfallSheet.Cells(1, 1) = "Ligne courante"
            'Line number value
            InsertStackedWaterfallSheet.Cells(1, 2).NumberFormat = "0.00"
            ' The row counter starts at 2, the first row below this header line;
            ' CleanStackedWaterfallSheet resets it.
            InsertStackedWaterfallSheet.Cells(1, 2).value = 2

            'Nombre de waterfall total
            InsertStackedWaterfallSheet.Cells(1, 4) = "Nombre de waterfall total"
            'Waterfall count value
            InsertStackedWaterfallSheet.Cells(1, 5).NumberFormat = "0.00"
            InsertStackedWaterfallSheet.Cells(1, 5).value = 0

            'hide sheet
            InsertStackedWaterfallSheet.Visible = MsExcel.XlSheetVisibility.xlSheetHidden

            ' The null-conditional call skips reactivation when no active worksheet was captured.
            Dim q = wAt?.TryActivate()

        End Function

        ''' <summary>
        ''' Example: if column A holds IDs 5, 7 and 9 and the workbook's charts carry markers 7 and
        ''' 9, under either the old or the new stacked waterfall type, only the rows for 5 are
        ''' deleted. Union also removes IDs present under both markers.
        ''' </summary>
        Public Shared Sub CleanStackedWaterfallSheet(Ws As MsExcel.Worksheet)
            Log.Info("Cleaning stacked waterfall intermediary sheet")
            Dim listIds = GetIdsOfGeneratedCharts(Ws)
            Dim wb = CType(Ws.Parent, MsExcel.Workbook)
            Dim oldChartIds = GetListOfLorviLinChartsInWb(wb, Charting.ChartType.OldStackedWaterfall)
            Dim chartIds = GetListOfLorviLinChartsInWb(wb, Charting.ChartType.StackedWaterfall)
            Dim existingChartIds = oldChartIds.Union(chartIds).ToList()
            listIds.RemoveAll(Function(p) existingChartIds.Contains(p))
            DeleteChartDataForSpecificIDs(Ws, listIds)

            ' Resets the B1 row counter to two rows past the used range. For example, 30 used rows
            ' give 32, which leaves one blank row before the next block.
            Ws.Cells(1, 2).value = Ws.UsedRange.Rows.Count + 2
        End Sub

        ''' <summary>
        ''' Performs the same cleanup as CleanStackedWaterfallSheet against charts marked as Bridge,
        ''' except that ID 1 is kept even when no chart carries it. The next-line counter here lives
        ''' in row 2 column 14.
        ''' </summary>
        Public Shared Sub CleanWaterfallSheet(Ws As MsExcel.Worksheet)
            Log.Info("Cleaning waterfall intermediary sheet")
            Dim listIds = GetIdsOfGeneratedCharts(Ws)
            Dim wb = CType(Ws.Parent, MsExcel.Workbook)
            Dim existingChartIds = GetListOfLorviLinChartsInWb(wb, Charting.ChartType.Bridge)
            listIds.RemoveAll(Function(p) existingChartIds.Contains(p))
            If listIds.Contains(1) Then listIds.Remove(1)
            DeleteChartDataForSpecificIDs(Ws, listIds)

            Ws.Cells(2, 14).value = Ws.UsedRange.Rows.Count + 2
        End Sub


        ''' <summary>
        ''' Walks column A upward from the last used row, using End(xlUp) to jump from one nonblank
        ''' cell to the next, and stops at the header in row 1. IDs therefore come back bottom to
        ''' top, and a sheet holding only headers yields an empty list. Each cell value is converted
        ''' to Integer as it is added.
        ''' </summary>
        Private Shared Function GetIdsOfGeneratedCharts(Ws As MsExcel.Worksheet) As List(Of Integer)
            Dim listIds As New List(Of Integer)
            Dim bridgeFirstCell As MsExcel.Range = Ws.UsedRange.Cells(Ws.UsedRange.Columns(1).rows.count, 1).end(MsExcel.XlDirection.xlUp)
            While bridgeFirstCell.Row > 1
                listIds.Add(bridgeFirstCell.Value)
                bridgeFirstCell = bridgeFirstCell.Offset(-1, 0).End(MsExcel.XlDirection.xlUp)
            End While

            Return listIds
        End Function

        ''' <summary>
        ''' Scans every sheet, chart sheets included, and collects the marker content of each chart,
        ''' embedded or standalone, that carries a marker for chartType. The list can hold repeats
        ''' if several charts share an ID.
        ''' </summary>
        Private Shared Function GetListOfLorviLinChartsInWb(wb As MsExcel.Workbook, chartType As Charting.ChartType) As List(Of Integer)
            Dim listOfBridgeInWb As New List(Of Integer)

            For Each curWs In wb.Sheets()
                If TypeOf curWs Is MsExcel.Worksheet Then
                    Dim curChartObjectsInWs As MsExcel.ChartObjects = CType(curWs, MsExcel.Worksheet).ChartObjects()
                    For Each chartObject As MsExcel.ChartObject In curChartObjectsInWs
                        If ChartTypeMarker.HasMarker(chartObject.Chart, chartType) Then
                            listOfBridgeInWb.Add(ChartTypeMarker.GetMarkerContent(chartObject.Chart, chartType))
                        End If
                    Next
                ElseIf TypeOf curWs Is MsExcel.Chart Then
                    If ChartTypeMarker.HasMarker(CType(curWs, MsExcel.Chart), chartType) Then
                        listOfBridgeInWb.Add(ChartTypeMarker.GetMarkerContent(CType(curWs, MsExcel.Chart), chartType))
                    End If
                End If
            Next

            Return listOfBridgeInWb
        End Function

        ''' <summary>
        ''' Uses the same bottom-up walk as GetIdsOfGeneratedCharts. A matched block runs from the
        ''' row above its ID cell to two rows above the next nonblank cell below. For example, with
        ''' IDs in A20 and A35, rows 19 to 33 are deleted as whole rows.
        ''' </summary>
        Private Shared Sub DeleteChartDataForSpecificIDs(sheet As MsExcel.Worksheet, chartIdsToDelete As List(Of Integer))
            Dim bridgeFirstCell As MsExcel.Range = sheet.UsedRange.Cells(sheet.UsedRange.Columns(1).rows.count, 1).end(MsExcel.XlDirection.xlUp)
            While bridgeFirstCell.Row > 1
                If chartIdsToDelete.Contains(bridgeFirstCell.Value) Then
                    Log.Info("Delete data for bridge : " & bridgeFirstCell.Value)
                    Dim bridgeDataRng As MsExcel.Range = sheet(bridgeFirstCell.Offset(-1, 0), bridgeFirstCell.End(MsExcel.XlDirection.xlDown).Offset(-2, 0)).EntireRow
                    ' The cursor moves above the block before Delete runs, so the walk continues
                    ' from a cell that survives the deletion. Because the walk goes bottom-up,
                    ' removed rows only shift cells below the cursor.
                    bridgeFirstCell = bridgeFirstCell.Offset(-1, 0).End(MsExcel.XlDirection.xlUp)
                    bridgeDataRng.Delete()
                Else
                    bridgeFirstCell = bridgeFirstCell.Offset(-1, 0).End(MsExcel.XlDirection.xlUp)
                End If
            End While
        End Sub
    End Class
End Namespace
