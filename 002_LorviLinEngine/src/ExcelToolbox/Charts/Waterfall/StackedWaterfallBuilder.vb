Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Excel.Charts
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.Excel.Charts.Waterfall.DataSourceManager
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts.Waterfall
    ''' <summary>
    ''' Builds a stacked waterfall from a block of columns the user places on a sheet (see
    ''' ColumnsContainer), so StackedWaterfall can read and change it later. A row is a pillar when
    ''' its sum equals the running total before it (the first row always is); any other row is a
    ''' variation. Each source series is a segment of the bar; the option cells turn the pillars or
    ''' the variations into one consolidated bar, through formulas, so changing a flag redraws the
    ''' chart.
    ''' </summary>
    Friend Class StackedWaterfallBuilder
        Inherits WaterfallBuilderBase

        ''' <summary>Two values closer than this count as equal when pillars are recognised.</summary>
        Private Const Tolerance As String = "0.000001"

        Private ReadOnly _options As StackedWaterfallOptions
        Private ReadOnly _notifier As StackedWaterfallCreatedNotifier

        Friend Sub New(options As StackedWaterfallOptions, notifier As StackedWaterfallCreatedNotifier)
            _options = options
            _notifier = notifier
        End Sub

        Public Overrides ReadOnly Property LorviLinAction As Stats.Tracking.LorviLinActions
            Get
                Return Stats.Tracking.LorviLinActions.XLSStackedWaterfall
            End Get
        End Property

        Protected Overrides Function UpdateWaterfallFromRange(sourceRange As MsExcel.Range, waterfallToUpdate As MsExcel.Chart) As Boolean
            Return CreateOrUpdateWaterfall(sourceRange, waterfallToUpdate)
        End Function

        Protected Overrides Function CreateWaterfallFromRange(sourceRange As MsExcel.Range) As Boolean
            Return CreateOrUpdateWaterfall(sourceRange, Nothing)
        End Function

        Private Function CreateOrUpdateWaterfall(sourceRange As MsExcel.Range, waterfall As MsExcel.Chart) As Boolean
            Dim returnMessage = SourceDataValidation.IsRangeValidForOldStackedWaterfallCreation(sourceRange)
            If returnMessage.Item1 Then
                Dim parts = SourceDataValidation.GetStackedWaterfallLabelDataAndTitle(sourceRange)
                returnMessage = SourceDataValidation.IsContentValidForOldStackedWaterfallCreation(sourceRange, parts.Item3)
                If returnMessage.Item1 Then Return Build(parts.Item1, parts.Item2, parts.Item3, parts.Item4, waterfall)
            End If
            UserDialog.ShowMsgBox(returnMessage.Item2, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Messages.Instance.Common.TitleActionImpossible)
            Return False
        End Function

        Private Function Build(sourceXLabel As MsExcel.Range, sourceSeriesLabel As MsExcel.Range, sourceData As MsExcel.Range, sourceTitle As MsExcel.Range, waterfall As MsExcel.Chart) As Boolean
            Dim rows = sourceData.Rows.Count
            Dim cols = sourceData.Columns.Count
            Dim dataSource As New EmbeddedDataSourceManager(Engine.Excel.Application)
            ' The user cancelled the choice of where the block goes.
            If Not dataSource.InitializeDataSource(rows) Then Return False

            Dim container As New ColumnsContainer(dataSource, rows, StyleLibrary.GetInstance(True))
            container.AddFixedColumns()
            container.ConsolidatePillarsCell.Value = _options.ConsolidatePillars
            If rows > 1 Then container.ConsolidateVariationsCell.Value = _options.ConsolidateVariations

            ' The data columns sit side by side, so a row of them is one contiguous range.
            Dim dataColumns As New List(Of MsExcel.Range)
            Dim segmentColumns As New List(Of MsExcel.Range)
            For i = 1 To cols
                dataColumns.Add(dataSource.AddColumnRange(rows, ColumnsContainer.GetHeader(ColumnsContainer.Data).WithDynamicSeriesIndex(CStr(i))))
            Next
            For i = 1 To cols
                segmentColumns.Add(dataSource.AddColumnRange(rows, ColumnsContainer.GetHeader(ColumnsContainer.PositiveSeriesAboveXAxis).WithDynamicSeriesIndex(CStr(i))))
            Next

            Dim address = Function(column As MsExcel.Range, row As Integer) CType(column.Cells(row), MsExcel.Range).Address(False, False)
            For r = 1 To rows
                Dim combined = address(container.CombinedDataRange, r)
                Dim pillar = address(container.PillarForCagrArrowRange, r)
                Dim isVariation = $"{pillar}="""""
                Dim before = If(r = 1, "0", address(container.CurrentTotalRange, r - 1))
                Dim rowValues = $"{address(dataColumns(0), r)}:{address(dataColumns(cols - 1), r)}"

                container.ChartNumberRange.Cells(r).Value = dataSource.GetCurrentChartNumber()
                For i = 0 To cols - 1
                    Dim sourceCell As MsExcel.Range = sourceData.Cells(r, i + 1)
                    dataColumns(i).Cells(r).Formula = $"='{sourceCell.Worksheet.NameFormulaCompatible()}'!{sourceCell.Address()}"
                Next
                container.CombinedDataRange.Cells(r).Formula = $"=SUM({rowValues})"
                container.NegativeDataSumRange.Cells(r).Formula = $"=SUMIF({rowValues},""<0"")"
                container.PositiveDataSumRange.Cells(r).Formula = $"=SUMIF({rowValues},"">0"")"
                container.PillarForCagrArrowRange.Cells(r).Formula = If(r = 1, $"={combined}", $"=IF(ABS({combined}-{before})<{Tolerance},{combined},"""")")
                container.CurrentTotalRange.Cells(r).Formula = $"=IF({isVariation},{before}+{combined},{combined})"
                ' The invisible base lifts a variation to the running total before it, less its
                ' decreases (or, consolidated, less the whole decrease), so its bar stacks upward
                ' from there.
                container.GapColumnRange.Cells(r).Formula = $"=IF({isVariation},{before}+{container.IfConsolidateVariationsFormula($"MIN({combined},0)", address(container.NegativeDataSumRange, r))},0)"
                container.PillarColumnRange.Cells(r).Formula = $"=IF({isVariation},0,{container.IfConsolidatePillarsFormula(combined, 0)})"
                container.VariationRanges.PositiveAboveColumn.Cells(r).Formula = $"=IF({isVariation},{container.IfConsolidateVariationsFormula($"MAX({combined},0)", 0)},0)"
                container.VariationRanges.NegativeAboveColumn.Cells(r).Formula = $"=IF({isVariation},{container.IfConsolidateVariationsFormula($"MAX(-{combined},0)", 0)},0)"
                For i = 0 To cols - 1
                    Dim value = address(dataColumns(i), r)
                    segmentColumns(i).Cells(r).Formula = $"=IF({isVariation},{container.IfConsolidateVariationsFormula(0, $"ABS({value})")},{container.IfConsolidatePillarsFormula(0, value)})"
                Next
                container.TotalLabelPositionsAboveBarRange.Cells(r).Formula = $"=IF({isVariation},{before}+{container.IfConsolidateVariationsFormula($"MAX({combined},0)", address(container.PositiveDataSumRange, r))},{address(container.PositiveDataSumRange, r)})"
                container.TotalLabelDataAboveBarRange.Cells(r).Formula = $"={combined}"
            Next
            container.CombinedDataRange.Worksheet.Calculate()

            If waterfall Is Nothing Then
                Dim shape = sourceData.Application.ActiveWorkbook.ActiveSheet.Shapes.AddChart(MsExcel.XlChartType.xlColumnStacked, sourceData.Left + sourceData.Width, sourceData.Top, 500, 300)
                waterfall = shape.Chart
            End If
            dataSource.SetDestinationChartShape(CType(waterfall.Parent, MsExcel.ChartObject).ShapeRange.Item(1))
            ChartTypeMarker.MarkChart(waterfall, Charting.ChartType.StackedWaterfall, dataSource.GetCurrentChartNumber())

            Dim style = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat
            Dim seriesCollection = CType(waterfall.SeriesCollection(), MsExcel.SeriesCollection)
            While seriesCollection.Count <> 0
                CType(seriesCollection.Item(1), MsExcel.Series).Delete()
            End While
            ' The base comes first: StackedWaterfall finds the block through the first series.
            Dim gap = AddSeries(seriesCollection, "Supporting Values", container.GapColumnRange, sourceXLabel)
            gap.Format.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            AddSeries(seriesCollection, "Pillars", container.PillarColumnRange, sourceXLabel).Interior.Color = style.CustomColors.BridgeTotal
            AddSeries(seriesCollection, "Positive Variations", container.VariationRanges.PositiveAboveColumn, sourceXLabel).Interior.Color = style.CustomColors.BridgeUp
            AddSeries(seriesCollection, "Negative Variations", container.VariationRanges.NegativeAboveColumn, sourceXLabel).Interior.Color = style.CustomColors.BridgeDown
            For i = 0 To cols - 1
                Dim name = If(sourceSeriesLabel IsNot Nothing, CStr(CType(sourceSeriesLabel.Cells(i + 1), MsExcel.Range).Text), $"Series {i + 1}")
                AddSeries(seriesCollection, name, segmentColumns(i), sourceXLabel).Interior.Color = style.CustomColors(i)
            Next
            Dim labels = AddSeries(seriesCollection, "Label Position", container.TotalLabelPositionsAboveBarRange, sourceXLabel)
            labels.ChartType = MsExcel.XlChartType.xlXYScatter
            labels.MarkerStyle = MsExcel.XlMarkerStyle.xlMarkerStyleNone
            Charting.LabelSeries(labels, container.TotalLabelDataAboveBarRange, MsExcel.XlDataLabelPosition.xlLabelPositionAbove)

            waterfall.HasTitle = sourceTitle IsNot Nothing
            If sourceTitle IsNot Nothing Then waterfall.ChartTitle.Formula = "='" & sourceTitle.Worksheet.NameFormulaCompatible() & "'!" & sourceTitle.Address(False, False)
            If sourceXLabel Is Nothing Then
                waterfall.Axes(MsExcel.XlAxisType.xlCategory, MsExcel.XlAxisGroup.xlPrimary).TickLabelPosition = MsExcel.XlTickLabelPosition.xlTickLabelPositionNone
            End If

            _notifier?.NotifyCreated(waterfall)
            Return True
        End Function

        Private Shared Function AddSeries(seriesCollection As MsExcel.SeriesCollection, name As String, values As MsExcel.Range, xValues As MsExcel.Range) As MsExcel.Series
            Dim series = seriesCollection.NewSeries()
            series.Name = name
            series.Values = values
            If xValues IsNot Nothing Then series.XValues = xValues
            Return series
        End Function
    End Class
End Namespace
