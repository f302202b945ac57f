' Fills a sample Excel workbook, copied from a template, with samples of each entry of a chosen
' table style. Create makes that style active in the shared StyleLibrary and opens the workbook.
' It then runs one step per sheet in a fixed order, and the list-driven steps read the active
' style back from the library. Each of those steps lays out one numbered block per list entry,
' going down from row 8 (row 19 for row heights) or right from column F for column widths, and
' uses the two helpers at the end for cell text and row heights. Cleanup runs last and saves the
' file.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Style
Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.ExcelToolbox.Charts.Waterfall
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports System.Drawing
Imports Microsoft.VisualBasic

Namespace ExcelToolbox.IntegratorTools.SampleDocument

    Public Class SampleDocumentCreator

        ''' <summary>
        ''' Positions in the zero-based list from WorksheetsList; GenerateWaterfall adds 1 to reach
        ''' the same position in Excel's one-based Sheets collection, and RowsAndColumnSheetIndex is
        ''' shared by two steps.
        ''' </summary>
        Private Enum SheetIndexes
            SmartFormatRefSheetIndex = 1
            BridgeRefSheetIndex = 2
            BackgroundAndBordersStyleSheetIndex = 3
            CustomStylesIndex = 4
            NumStyleSheetIndex = 5
            BackgroundColorSheetIndex = 6
            FontSheetIndex = 7
            BorderSheetIndex = 8
            RowsAndColumnSheetIndex = 9
        End Enum

        ''' <summary>
        ''' Column F holds each block's number label; samples start one column to its right.
        ''' </summary>
        Private Const FColumnIndex As Integer = 6
        Private Const FirstContentLine As Integer = 8
        ''' <summary>
        ''' Workbook-level name of the source range for the waterfall; the template has to define
        ''' it.
        ''' </summary>
        Private Const WaterfallDataRangeName As String = "RefDoc_WaterfallData"

        ''' <summary>
        ''' The style must be active before any step reads it, and Cleanup must come last because it
        ''' saves; the workbook is left open.
        ''' </summary>
        Public Shared Sub Create(path As String, style As TableStyle)
            StyleLibrary.GetInstance(True).ActiveStyle = style

            Dim workbook As MsExcel.Workbook
            workbook = Engine.Excel.Application.Workbooks.Open(path)
            workbook.Activate()
            Dim sheetsList As List(Of MsExcel.Worksheet) = workbook.WorksheetsList()

            SmartFormatCharts(sheetsList)
            GenerateWaterfall(workbook)
            SmartFormatTables(sheetsList)
            CustomLineStyle(sheetsList)
            NumberFormats(sheetsList)
            CopyBackgroundColor(sheetsList)
            CustomFont(sheetsList)
            CopyBorders(sheetsList)
            ColumnsFormat(sheetsList)
            RowsFormat(sheetsList)
            Cleanup(workbook)
        End Sub

        ''' <summary>
        ''' The builder works from the current selection, so the sheet and named range are selected
        ''' first; Sheets is one-based, so 2 + 1 opens the third sheet. On failure the sheet gets no
        ''' chart and the later steps still run.
        ''' </summary>
        Private Shared Sub GenerateWaterfall(workbook As MsExcel.Workbook)
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    workbook.Sheets(SheetIndexes.BridgeRefSheetIndex + 1)

            smartFormatRefSheet.Select()
            workbook.Names.Item(WaterfallDataRangeName).RefersToRange.Select()
            Dim waterfallBuilder As New WaterfallBuilder
            Dim success As Boolean = waterfallBuilder.TryCreateChartFromSelection()
            If success = False Then Return
            Dim waterfallChartObject As MsExcel.ChartObject
            ' The first chart object on the sheet is taken as the new chart and placed in points:
            ' 250 from the left, 70 from the top, 400 by 280.
            waterfallChartObject = smartFormatRefSheet.ChartObjects(1)
            waterfallChartObject.Top = 70
            waterfallChartObject.Left = 250
            waterfallChartObject.Width = 400
            waterfallChartObject.Height = 280
        End Sub

        Private Shared Sub SmartFormatCharts(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet = sheets(SheetIndexes.SmartFormatRefSheetIndex)

            For Each oChart As MsExcel.ChartObject In smartFormatRefSheet.ChartObjects()
                ChartFormatter.AutoSmartFormatChart(oChart.Chart)
            Next
        End Sub

        Private Shared Sub SmartFormatTables(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.BackgroundAndBordersStyleSheetIndex)

            smartFormatRefSheet.Select()
            ' Formats the fixed block F9:H21 in one call, without a range confirmation.
            RangesFormatter.SmartFormatRanges(smartFormatRefSheet.Range("F" & 9, "H" & 21), RangeUndo.UserRangeConfirmation.None, True)
        End Sub

        ''' <summary>
        ''' Each line style gets a three-row block of two sample rows and a 5-point spacer; for
        ''' example, lineIndex 1 starts at row 8 + 3 = 11, with the label "2)" in F11, the style on
        ''' G11:H12 and row 13 as the spacer.
        ''' </summary>
        Private Shared Sub CustomLineStyle(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.CustomStylesIndex)
            Dim lineStartIndex As Integer = FirstContentLine
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            For lineIndex As Integer = 0 To activeStyle.LineStyleList.Count - 1
                Dim lineNumber As Integer = lineIndex + 1
                Dim style As LineStyle = activeStyle.LineStyleList(lineIndex)
                SetCellValuesInColumns(smartFormatRefSheet, lineStartIndex, FColumnIndex,
                                       $"{lineNumber})", style.Name, "100")
                SetCellValuesInColumns(smartFormatRefSheet, lineStartIndex + 1, FColumnIndex + 1,
                                       style.Name, "100")
                ApplyStyleToRange(style, smartFormatRefSheet, "G", "H", lineStartIndex, 1)
                SetRowsHeights(smartFormatRefSheet, lineStartIndex, 20)
                SetRowsHeights(smartFormatRefSheet, lineStartIndex + 1, 20)
                SetRowsHeights(smartFormatRefSheet, lineStartIndex + 2, 5)
                lineStartIndex += 3
            Next
        End Sub

        ''' <summary>
        ''' Applies the format to startColumn/startLine through endColumn/(startLine +
        ''' numberOfLines); the default 0 gives one row, so G, J, 8 is G8:J8, while G, H, 8, 1 is
        ''' G8:H9.
        ''' </summary>
        Private Shared Sub ApplyStyleToRange(style As RngFormatItem, sheet As MsExcel.Worksheet,
                                             startColumn As String, endColumn As String,
                                             startLine As Integer, Optional numberOfLines As Integer = 0)
            style.ApplyFormat(sheet.Range($"{startColumn}{startLine}",
                                          $"{endColumn}{startLine + numberOfLines}"))
        End Sub

        ''' <summary>
        ''' Two rows per number format: the same four sample values in G:J under the format, then a
        ''' 5-point spacer, so entry n starts at row 8 + 2(n-1).
        ''' </summary>
        Private Shared Sub NumberFormats(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.NumStyleSheetIndex)
            Dim lineStartIndex As Integer = 8
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            For lineIndex As Integer = 0 To activeStyle.NumFormatList.Count - 1
                Dim lineNumber As Integer = lineIndex + 1
                Dim style As RngFormatItem = activeStyle.NumFormatList(lineIndex)
                SetCellValuesInColumns(smartFormatRefSheet, lineStartIndex, FColumnIndex,
                                       $"{lineNumber})", "100", "0", "10000", "-100")
                ApplyStyleToRange(style, smartFormatRefSheet, "G", "J", lineStartIndex)
                SetRowsHeights(smartFormatRefSheet, lineStartIndex, 20, 5)
                lineStartIndex += 2
            Next
        End Sub

        ''' <summary>
        ''' Each interior colour fills a single G cell, two rows apart.
        ''' </summary>
        Private Shared Sub CopyBackgroundColor(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.BackgroundColorSheetIndex)
            Dim lineStartIndex As Integer = FirstContentLine
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            For lineIndex As Integer = 0 To activeStyle.InteriorColorList.Count - 1
                Dim lineNumber As Integer = lineIndex + 1
                Dim interiorColorFormat As RngFormatItem = activeStyle.InteriorColorList(lineIndex)

                SetCellValuesInColumns(smartFormatRefSheet, lineStartIndex, FColumnIndex,
                                       $"{lineNumber})")
                interiorColorFormat.ApplyFormat(smartFormatRefSheet.Range($"G{ lineStartIndex}"))
                SetRowsHeights(smartFormatRefSheet, lineStartIndex, 20, 5)
                lineStartIndex += 2
            Next
        End Sub

        ''' <summary>
        ''' GetFonts returns RngFormatItem entries that are assigned to an RngFont, so each entry
        ''' must be one at run time.
        ''' </summary>
        Private Shared Sub CustomFont(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.FontSheetIndex)
            Dim lineStartIndex As Integer = FirstContentLine
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            Dim fonts As List(Of RngFormatItem) = activeStyle.GetFonts()
            For lineIndex As Integer = 0 To fonts.Count - 1
                Dim lineNumber As Integer = lineIndex + 1
                Dim font As RngFont = fonts(lineIndex)
                SetCellValuesInColumns(smartFormatRefSheet, lineStartIndex, FColumnIndex,
                                       $"{lineNumber})", font._name & ", " & font._size & "pt")

                ' The OLE colour is turned into a Color so GalleryFonts can choose the fill set
                ' behind the sample text.
                Dim fontColor As Color = Colors.ColorConverter.ColorOleToColor(font.GetRgbColor())
                Dim cellColor As Color = GalleryFonts.GetBackgroundColor(fontColor)

                font.ApplyFormat(smartFormatRefSheet.Range($"G{lineStartIndex}"))
                smartFormatRefSheet.Range($"G{lineStartIndex}").Interior.Color = cellColor
                SetRowsHeights(smartFormatRefSheet, lineStartIndex, 20, 5)
                lineStartIndex += 2
            Next
        End Sub

        ''' <summary>
        ''' Each border format is shown on a two-row G:H sample followed by a spacer, three rows per
        ''' block.
        ''' </summary>
        Private Shared Sub CopyBorders(sheets As List(Of MsExcel.Worksheet))

            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.BorderSheetIndex)
            Dim lineStartIndex As Integer = FirstContentLine
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            For lineIndex As Integer = 0 To activeStyle.BorderFormatList.Count - 1
                Dim lineNumber As Integer = lineIndex + 1
                Dim insideBordersList As LineStyle = activeStyle.BorderFormatList(lineIndex)
                SetCellValuesInColumns(smartFormatRefSheet, lineStartIndex, FColumnIndex,
                                       $"{lineNumber})")
                ApplyStyleToRange(insideBordersList, smartFormatRefSheet, "G", "H", lineStartIndex, 1)
                SetRowsHeights(smartFormatRefSheet, lineStartIndex, 20, 20, 5)
                lineStartIndex += 3
            Next
        End Sub

        ''' <summary>
        ''' Works rightward on row 8: entry n labels column 6 + 2(n-1), narrows it to width 5 and
        ''' applies the width format to rows 8–15 of the next column, shaded grey; for example,
        ''' entry 2 labels H8 and formats I8:I15. The widths apply to whole columns, so the F–K band
        ''' that RowsFormat fills later on this sheet gets them too.
        ''' </summary>
        Private Shared Sub ColumnsFormat(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.RowsAndColumnSheetIndex)
            Dim columnStartIndex As Integer = FColumnIndex
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            For columnIndex As Integer = 0 To activeStyle.ColumnWidthList.Count - 1
                Dim lineNumber As Integer = columnIndex + 1
                Dim columnWidthFormat As RngFormatItem = activeStyle.ColumnWidthList(columnIndex)
                SetCellValuesInColumns(smartFormatRefSheet, FirstContentLine, columnStartIndex,
                                       $"{lineNumber})")
                smartFormatRefSheet.Columns(columnStartIndex).ColumnWidth = 5

                Dim cellRange As MsExcel.Range =
                        smartFormatRefSheet.Range(smartFormatRefSheet.Cells(8, columnStartIndex + 1),
                                                  smartFormatRefSheet.Cells(15, columnStartIndex + 1))
                columnWidthFormat.ApplyFormat(cellRange)

                cellRange.Interior.Color = RGB(224, 224, 224)
                SetRowsHeights(smartFormatRefSheet, FirstContentLine, 20)
                columnStartIndex += 2
            Next
        End Sub

        ''' <summary>
        ''' Works downward from row 19, below the rows ColumnsFormat uses on this sheet: entry n
        ''' labels F at row 19 + 3(n-1), applies the height to F:K of the next row with grey shading
        ''' and makes the row after that a 5-point spacer; entry 1 uses F19, F20:K20 and row 21.
        ''' </summary>
        Private Shared Sub RowsFormat(sheets As List(Of MsExcel.Worksheet))
            Dim smartFormatRefSheet As MsExcel.Worksheet =
                    sheets(SheetIndexes.RowsAndColumnSheetIndex)
            Dim lineStartIndex As Integer = 19
            Dim activeStyle As TableStyle = StyleLibrary.GetInstance(True).ActiveStyle
            For rowIndex As Integer = 0 To activeStyle.RowHeightList.Count - 1
                Dim lineNumber As Integer = rowIndex + 1
                Dim rowHeightFormat As RngFormatItem = activeStyle.RowHeightList(rowIndex)
                smartFormatRefSheet.Range($"F{lineStartIndex}").Value =
                                    $"{lineNumber})"
                ApplyStyleToRange(rowHeightFormat, smartFormatRefSheet, "F", "K", lineStartIndex + 1)

                smartFormatRefSheet.Range($"F{lineStartIndex + 1}", $"K{lineStartIndex + 1}").Interior.Color = RGB(224, 224, 224)
                smartFormatRefSheet.Rows(lineStartIndex + 2).RowHeight = 5

                lineStartIndex += 3
            Next
        End Sub

        ''' <summary>
        ''' Selects A1 on each visible sheet so the file opens at the top, skipping hidden ones
        ''' because Activate needs a visible sheet, then selects sheet 1 and saves to the opened
        ''' path.
        ''' </summary>
        Private Shared Sub Cleanup(workbook As MsExcel.Workbook)

            Dim sheets As MsExcel.Sheets = workbook.Sheets

            For index As Integer = 1 To sheets.Count
                Dim activeSheet As MsExcel.Worksheet = sheets(index)
                If activeSheet.Visible = MsExcel.XlSheetVisibility.xlSheetVisible Then
                    activeSheet.Activate()
                    activeSheet.Range("A1").Select()
                End If
            Next
            workbook.Sheets(1).Select()
            workbook.Save()
        End Sub

        ''' <summary>
        ''' Writes the values left to right along one row; with no values, nothing is written.
        ''' </summary>
        Private Shared Sub SetCellValuesInColumns(sheet As MsExcel.Worksheet, lineNumber As Integer, startingColumnIndex As Integer, ParamArray values() As String)
            Dim columnIndex As Integer = startingColumnIndex
            For Each value As String In values
                sheet.Cells(lineNumber, columnIndex).Value = value
                columnIndex += 1
            Next
        End Sub

        ''' <summary>
        ''' Sets consecutive rows to the heights in points, e.g. (r, 20, 5) makes row r 20 and row
        ''' r+1 5.
        ''' </summary>
        Private Shared Sub SetRowsHeights(sheet As MsExcel.Worksheet, startingLineNumber As Integer, ParamArray heights() As Integer)
            Dim lineIndex As Integer = startingLineNumber
            For Each height As Integer In heights
                sheet.Rows(lineIndex).RowHeight = height
                lineIndex += 1
            Next
        End Sub
    End Class
End Namespace
