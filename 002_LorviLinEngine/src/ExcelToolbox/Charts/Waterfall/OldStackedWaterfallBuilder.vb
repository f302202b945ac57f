' Builds or rebuilds a stacked waterfall chart in Excel from a selected range. Both entry points
' validate the selection and split it into category labels, series labels, numeric data and an
' optional title. They check the content, then hand off to one shared routine. That routine
' computes helper columns through OldHiddenSheetComputationStackedWaterfall and clears the chart.
' It then links every series and data label to those helper cells or to the source cells by
' formula, so the chart follows later edits on the sheet. GetPilars reads a range back out of an
' existing chart's first series formula.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelToolbox.Charting
Imports LorviLin.Engine.ExcelToolbox.Charting.ChartFormat
Imports LorviLin.Engine.ExcelToolbox.Charting.Rework
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Application
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace ExcelToolbox.Charts.Waterfall

	''' <summary>
	''' Chart builder for the XLSStackedWaterfall action. Its series wiring depends on the
	''' helper-range column layout returned by
	''' OldHiddenSheetComputationStackedWaterfall.ComputeSourceData.
	''' </summary>
	Friend Class OldStackedWaterfallBuilder
		Inherits WaterfallBuilderBase
		Public Overrides ReadOnly Property LorviLinAction As LorviLinActions
			Get
				Return LorviLinActions.XLSStackedWaterfall
			End Get
		End Property

		''' <summary>
		''' Validation runs in two stages: first the shape of the range, then its content, using the
		''' data part returned by the split. Each failure shows its message and returns False before
		''' the chart is touched. On success the existing chart is rebuilt in place.
		''' </summary>
		Protected Overrides Function UpdateWaterfallFromRange(sourceRange As Range, waterfallToUpdate As Chart) As Boolean
			Dim returnMessage As (Boolean, String)
			returnMessage = SourceDataValidation.IsRangeValidForOldStackedWaterfallCreation(sourceRange)
			If Not returnMessage.Item1 Then
				UserDialog.ShowMsgBox(returnMessage.Item2, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Messages.Instance.Common.TitleActionImpossible)
				Return False
			End If

			Dim sourceData As (Range, Range, Range, Range) = SourceDataValidation.GetStackedWaterfallLabelDataAndTitle(sourceRange)

			returnMessage = SourceDataValidation.IsContentValidForOldStackedWaterfallCreation(sourceRange, sourceData.Item3)
			If Not returnMessage.Item1 Then
				UserDialog.ShowMsgBox(returnMessage.Item2, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Messages.Instance.Common.TitleActionImpossible)
				Return False
			End If

			Return CreateOrUpdateWaterfall(sourceData.Item1, sourceData.Item2, sourceData.Item3, sourceData.Item4, waterfallToUpdate)
		End Function

		''' <summary>
		''' Runs the same two-stage validation as the update path but passes Nothing, so a new chart
		''' is created.
		''' </summary>
		Protected Overrides Function CreateWaterfallFromRange(sourceRange As Range) As Boolean
			Dim returnMessage As (Boolean, String)
			returnMessage = SourceDataValidation.IsRangeValidForOldStackedWaterfallCreation(sourceRange)
			If Not returnMessage.Item1 Then
				UserDialog.ShowMsgBox(returnMessage.Item2, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Messages.Instance.Common.TitleActionImpossible)
				Return False
			End If

			Dim sourceData As (Range, Range, Range, Range) = SourceDataValidation.GetStackedWaterfallLabelDataAndTitle(sourceRange)

			returnMessage = SourceDataValidation.IsContentValidForOldStackedWaterfallCreation(sourceRange, sourceData.Item3)
			If Not returnMessage.Item1 Then
				UserDialog.ShowMsgBox(returnMessage.Item2, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Messages.Instance.Common.TitleActionImpossible)
				Return False
			End If

			Return CreateOrUpdateWaterfall(sourceData.Item1, sourceData.Item2, sourceData.Item3, sourceData.Item4, Nothing)
		End Function

		''' <summary>
		''' Series are added in a fixed order that later steps index into. First comes the invisible
		''' base (helper column 5), then two label-carrying scatter series (columns 6 and 8). Next
		''' come a positive and a negative part per data column, then the zero line, and last one
		''' result series per data column. The helper range o has headers in row 1, so value rows
		''' run from row 2 through rows + 1.
		''' </summary>
		Private Function CreateOrUpdateWaterfall(sourceXLabel As Range, sourceSeriesLabel As Range, sourceData As Range, sourceTitle As Range, Optional waterfall As Chart = Nothing) As Boolean
			Dim wb As Workbook = Engine.Excel.Application.ActiveWorkbook

			' The build is blocked only when the workbook structure is protected and neither
			' helper sheet name exists. If either sheet is already there, protection does not stop
			' it.
			If (Not StackWaterfallSheetExists(wb)) AndAlso wb.ProtectStructure Then
				UserDialog.ShowMsgBox(Messages.Instance.Excel.WbProtected, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Messages.Instance.Common.TitleActionImpossible)
				Return False
			End If

			' Recalculating the source and then the helper range keeps the values read back below
			' current, including the marker text and the sign tests for label placement.
			sourceData.Calculate()

			Dim o As Range = OldHiddenSheetComputationStackedWaterfall.ComputeSourceData(sourceData, sourceSeriesLabel)
			o.Calculate()

			Dim rows As Integer = sourceData.Rows.Count
			Dim cols As Integer = sourceData.Columns.Count

			Dim hasTitle As Boolean = sourceTitle IsNot Nothing
			Dim hasXLabel As Boolean = sourceXLabel IsNot Nothing

			If waterfall Is Nothing Then
				waterfall = CreateMinimalWaterfall(sourceData, hasTitle)
			End If

			' The text in helper cell (2, 1) is stored on the chart as its type marker.
			ChartTypeMarker.MarkChart(waterfall, Charting.ChartType.OldStackedWaterfall, CStr(o.Cells(2, 1).value))

			Dim hiddenSerie As Series
			Dim dummySerie As Series
			Dim hiddenSerie2 As Series
			Dim amountSerieP As New List(Of Series)
			Dim amountSerieM As New List(Of Series)
			Dim color2Serie As New List(Of Series)
			Dim serie As Series
			Dim dl As DataLabel
			Dim pt As Point

			With waterfall
				' Deleting index 1 until the collection is empty removes every series, so an
				' updated chart is rebuilt from scratch.
				While .SeriesCollection().Count <> 0
					.SeriesCollection(1).Delete()
				End While
				hiddenSerie = .SeriesCollection.newseries()
				hiddenSerie.Name = "='" & o.Worksheet.NameFormulaCompatible & "'!" & o.Columns(5).cells(1).address(False, False)
				hiddenSerie.Values = o.Columns(5).resize(rows, 1).offset(1, 0)
				hiddenSerie.XValues = sourceXLabel

				dummySerie = .SeriesCollection.newseries()
				dummySerie.Name = "='" & o.Worksheet.NameFormulaCompatible & "'!" & o.Columns(6).cells(1).address(False, False)
				dummySerie.Values = o.Columns(6).resize(rows, 1).offset(1, 0)
				dummySerie.ChartType = XlChartType.xlXYScatterLinesNoMarkers

				hiddenSerie2 = .SeriesCollection.newseries()
				hiddenSerie2.Name = "='" & o.Worksheet.NameFormulaCompatible & "'!" & o.Columns(8).cells(1).address(False, False)
				hiddenSerie2.Values = o.Columns(8).resize(rows, 1).offset(1, 0)
				hiddenSerie2.ChartType = XlChartType.xlXYScatterLinesNoMarkers

				' Each data column owns a block of five helper columns starting at column 10, and
				' offsets 3 and 4 feed its positive and negative parts. For i = 1 that is columns
				' 13 and 14; for i = 2 it is columns 18 and 19.
				For i As Integer = 1 To cols
					serie = .SeriesCollection.newseries()
					serie.Name = "='" & o.Worksheet.NameFormulaCompatible & "'!" & o.Cells(1, 10 + (i - 1) * 5 + 3).address(False, False)
					serie.Values = o.Columns(10 + (i - 1) * 5 + 3).resize(rows, 1).offset(1, 0)
					amountSerieP.Add(serie)

					serie = .SeriesCollection.newseries()
					serie.Name = "='" & o.Worksheet.NameFormulaCompatible & "'!" & o.Cells(1, 10 + (i - 1) * 5 + 4).address(False, False)
					serie.Values = o.Columns(10 + (i - 1) * 5 + 4).resize(rows, 1).offset(1, 0)
					amountSerieM.Add(serie)
				Next

				' A two-point line at zero on the secondary axes, drawn as the horizontal
				' baseline.
				Dim xAxisSerie As Series = waterfall.SeriesCollection.newseries()
				With xAxisSerie
					.AxisGroup = XlAxisGroup.xlSecondary
					.ChartType = XlChartType.xlLine
					.XValues = "={-1,1}"
					.Values = "={0,0}"
					.Name = "X-Axis"
				End With

				' Removing the first entry count − 1 times leaves only the last legend entry
				' before the result series are added.
				waterfall.HasLegend = True
				For i = 1 To waterfall.Legend.LegendEntries().count - 1
					waterfall.Legend.LegendEntries(1).delete()
				Next

				' Result series use offset 5 of each block, e.g. column 15 for the first data
				' column. Their points carry the labels that show the source values.
				For i As Integer = 1 To cols
					serie = .SeriesCollection.newseries()
					serie.Name = "='" & o.Worksheet.NameFormulaCompatible & "'!" & o.Cells(1, 10 + (i - 1) * 5 + 5).address(False, False)
					serie.Values = o.Columns(10 + (i - 1) * 5 + 5).resize(rows, 1).offset(1, 0)
					color2Serie.Add(serie)
				Next

				' Removes one more entry, at position cols + 1, once the result series exist.
				waterfall.Legend.LegendEntries(cols + 1).delete()

				ChartFormatter.FormatChart(waterfall)
				CType(waterfall.Axes(XlAxisType.xlValue), Axis).MajorGridlines.Format.Line.Visible = MsoTriState.msoFalse

				waterfall.HasTitle = hasTitle
				If hasTitle Then
					waterfall.ChartTitle.Formula = "='" & sourceTitle.Worksheet.NameFormulaCompatible & "'!" & sourceTitle.Address(False, False)
				End If

				With xAxisSerie
					.Border.Color = waterfall.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary).border.color
					.Border.LineStyle = XlLineStyle.xlDash
					.Border.Weight = XlBorderWeight.xlHairline
				End With
				' The base series stays in the stack but has neither fill nor outline, so the
				' visible parts appear to float.
				hiddenSerie.Border.LineStyle = XlLineStyle.xlLineStyleNone
				hiddenSerie.Fill.Visible = MsoTriState.msoFalse
			End With

			' Without category labels, the primary category axis shows no tick labels.
			If Not hasXLabel Then
				waterfall.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary).TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
			End If

			With waterfall
				.HasAxis(XlAxisType.xlValue, XlAxisGroup.xlSecondary) = False
				.HasAxis(XlAxisType.xlCategory, XlAxisGroup.xlSecondary) = True
				With .Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
					' Setting the crossing far below any data keeps the primary category axis at
					' the bottom of the plot, even when values are negative.
					.Crossesat = -1000000000000000000
				End With
				' With AxisBetweenCategories off, the zero line's two points sit on the plot
				' edges, so the line spans the full width. The axis itself stays invisible.
				With CType(.Axes(XlAxisType.xlCategory, XlAxisGroup.xlSecondary), Axis)
					.AxisBetweenCategories = False
					.Crosses = XlAxisCrosses.xlAxisCrossesMinimum
					.MajorTickMark = XlTickMark.xlTickMarkNone
					.MinorTickMark = XlTickMark.xlTickMarkNone
					.TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
					.Format.Line.Visible = MsoTriState.msoFalse
				End With
			End With

			' Both scatter series draw nothing and serve only to anchor data labels.
			dummySerie.MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
			dummySerie.Border.LineStyle = XlLineStyle.xlLineStyleNone

			hiddenSerie2.MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
			hiddenSerie2.Border.LineStyle = XlLineStyle.xlLineStyleNone

			' Every label is a cell formula, so it updates with the sheet. Result labels show
			' source cell (j, k), while helper cells use row j + 1 because of the header row.
			For j As Integer = 1 To rows
				For k As Integer = 1 To cols
					serie = color2Serie(k - 1)
					pt = serie.Points(j)
					pt.HasDataLabel = True
					dl = pt.DataLabel
					dl.Text = "='" & sourceData.Worksheet.NameFormulaCompatible & "'!" & CStr(sourceData.Cells(j, k).Address(False, False))
					dl.Position = XlDataLabelPosition.xlLabelPositionCenter
				Next

				' The hiddenSerie2 label for each row links to helper column 9 and is centered.
				pt = hiddenSerie2.Points(j)
				pt.HasDataLabel = True
				dl = pt.DataLabel
				dl.Text = "='" & o.Worksheet.NameFormulaCompatible & "'!" & CStr(o.Cells(j + 1, 9).Address(False, False))
				dl.Position = XlDataLabelPosition.xlLabelPositionCenter

				' The dummy label links to helper column 7.
				pt = dummySerie.Points(j)
				pt.HasDataLabel = True
				dl = pt.DataLabel
				dl.Text = "='" & o.Worksheet.NameFormulaCompatible & "'!" & CStr(o.Cells(j + 1, 7).Address(False, False))

				' The label sits above the point when helper column 2 holds zero or more for that
				' row, and below otherwise; a row holding -5 gets its label below.
				If o.Cells(j + 1, 2).value >= 0 Then
					dl.Position = XlDataLabelPosition.xlLabelPositionAbove
				Else
					dl.Position = XlDataLabelPosition.xlLabelPositionBelow
				End If
			Next

			' Each data column takes the k-th custom color of the active style for all three of
			' its series, so its positive, negative and result parts read as one bar.
			Dim colors2 As ChartStyle = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat
			Dim col As Integer
			For k As Integer = 0 To cols - 1
				col = colors2.CustomColors(k)
				color2Serie(k).Interior.Color = col
				color2Serie(k).Border.LineStyle = XlLineStyle.xlLineStyleNone
				color2Serie(k).DataLabels.Font.color = colors2.WaterfallResultLabelFont._color

				amountSerieM(k).Interior.Color = col
				amountSerieM(k).Border.LineStyle = XlLineStyle.xlLineStyleNone

				amountSerieP(k).Interior.Color = col
				amountSerieP(k).Border.LineStyle = XlLineStyle.xlLineStyleNone
			Next

			hiddenSerie2.DataLabels.Font.color = colors2.WaterfallResultLabelFont._color
			dummySerie.DataLabels.Font.color = colors2.WaterfallResultLabelFont._color

			' Horizontal custom error bars form the dotted connectors. Every point but the last
			' gets +1.25 and −0.25 in x units, and the last gets zero. With rows = 4 the plus
			' array is {1.25, 1.25, 1.25, 0} and the minus array is {0.25, 0.25, 0.25, 0}.
			dummySerie.ErrorBar(XlErrorBarDirection.xlX, XlErrorBarInclude.xlErrorBarIncludeBoth, XlErrorBarType.xlErrorBarTypeCustom,
								 Enumerable.Repeat(1.25F, rows - 1).Concat(New Single(0) {}).ToArray(),
								 Enumerable.Repeat(0.25F, rows - 1).Concat(New Single(0) {}).ToArray())
			With dummySerie.ErrorBars
				.EndStyle = XlEndStyleCap.xlNoCap
				.Border.Color = waterfall.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary).border.color
				.Border.LineStyle = XlLineStyle.xlDot
				.Border.Weight = XlBorderWeight.xlHairline
			End With

			' The value axis and all labels take the number format of the first source cell.
			' Unlinking keeps that format from being replaced by the linked source format.
			waterfall.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary).TickLabels.NumberFormatLocal = sourceData.Cells(1, 1).NumberFormatLocal
			waterfall.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary).TickLabels.NumberFormatLinked = False
			For k As Integer = 1 To cols
				serie = color2Serie(k - 1)
				serie.DataLabels.numberformat = sourceData.Cells(1, 1).NumberFormat

				' Any error while unlinking is swallowed, so formatting continues for the
				' remaining series.
				Try
					serie.DataLabels.NumberFormatLinked = False
				Catch
				End Try
			Next

			hiddenSerie2.DataLabels.numberformat = sourceData.Cells(1, 1).NumberFormat

			Try
				hiddenSerie2.DataLabels.NumberFormatLinked = False
			Catch
			End Try

			dummySerie.DataLabels.numberformat = sourceData.Cells(1, 1).NumberFormat

			Try
				dummySerie.DataLabels.NumberFormatLinked = False
			Catch
			End Try

			Return True
		End Function

		''' <summary>
		''' The check succeeds if either of the two helper sheet names is present.
		''' </summary>
		Private Shared Function StackWaterfallSheetExists(activeWorkbook As Workbook) As Boolean
			Return ToolsExcel.IsExistingWs(activeWorkbook, "StBr3p1") OrElse ToolsExcel.IsExistingWs(activeWorkbook, "LORVILIN_StackedWaterfall")
		End Function

		''' <summary>
		''' Adds a stacked column chart to the active sheet, placed right of the source range at the
		''' same top and sized 500 by 300 points.
		''' </summary>
		Private Shared Function CreateMinimalWaterfall(sourceData As Range, hasTitle As Boolean) As Chart
			Dim waterfall As Chart = sourceData.Application.ActiveWorkbook.ActiveSheet.Shapes.addChart(XlChartType.xlColumnStacked, sourceData.Left + sourceData.Width, sourceData.Top, 500, 300).chart
			waterfall.HasTitle = hasTitle
			If hasTitle Then
				waterfall.ChartTitle.Format.TextFrame2.TextRange.Font.Size = 12
			End If
			Return waterfall
		End Function

		''' <summary>
		''' Rebuilds a range from the first series' formula after switching every "$E" to "$D". In
		''' =SERIES(name, x values, values, order), the values reference is the second-to-last
		''' comma-separated part.
		''' </summary>
		Friend Shared Function GetPilars(chart As Chart) As Range
			Dim serCol As SeriesCollection = chart.SeriesCollection()
			Dim firstSer As Series = serCol.Item(1)
			Dim seriesForml As String = firstSer.Formula
			Dim pilarFormula As String = seriesForml.Replace("$E", "$D")
			Dim ser() As String = pilarFormula.Split(",")

			' Counting from the end keeps the index right when earlier parts contain extra commas.
			' With the usual four parts, ind is 0 and ser(2) is taken.
			Dim ind As Integer = ser.Length - 4
			Dim rangeValues As String = ser(2 + ind)

			Return Engine.Excel.Application.Range(rangeValues)
		End Function
	End Class
End Namespace
