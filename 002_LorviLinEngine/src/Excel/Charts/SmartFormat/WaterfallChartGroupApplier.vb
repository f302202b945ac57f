' Sets gap width and overlap on simple and stacked waterfall charts and leaves other charts alone;
' ShouldBeApplied always returns True.
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.Extensions.ExcelChartExtensions

Namespace Excel.Charts.SmartFormat
	Public Class WaterfallChartGroupApplier
		Implements ExcelToolbox.Charts.SmartFormat.IStyleApplier

		Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements ExcelToolbox.Charts.SmartFormat.IStyleApplier.ShouldBeApplied
			Return True
		End Function

		Public Sub ApplyStyle(chart As Microsoft.Office.Interop.Excel.Chart, chartStyle As ChartStyle) Implements ExcelToolbox.Charts.SmartFormat.IStyleApplier.ApplyStyle
			If Not ChartTypeMarker.IsSimpleWaterfall(chart) AndAlso Not ChartTypeMarker.IsAnyKindOfStackedWaterfall(chart) Then Exit Sub

			Dim _ChartGroup = chart.TryGetChartGroup
			If _ChartGroup Is Nothing Then Exit Sub

			'Default
			_ChartGroup.GapWidth = 70

			' Both values must be present to override. If the style has a gap width but no
			' overlap, the gap width stays at the default 70 and the overlap keeps its current
			' value.
			If chartStyle.WaterfallChartSeriesOverlap.HasValue AndAlso chartStyle.WaterfallChartGapWidth.HasValue Then
				_ChartGroup.Overlap = chartStyle.WaterfallChartSeriesOverlap.Value
				_ChartGroup.GapWidth = chartStyle.WaterfallChartGapWidth.Value
			End If
		End Sub

	End Class
End Namespace
