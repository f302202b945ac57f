' Sets series overlap and gap width from a chart style on clustered column, clustered bar and
' stacked bar charts, and leaves every other chart type unchanged. ShouldBeApplied is True only
' when both values are present, and ApplyStyle throws when either is missing, so ShouldBeApplied
' is the check to make before calling ApplyStyle.
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.Extensions.ExcelChartExtensions

Namespace Excel.Charts.SmartFormat
	Public Class RegularChartGroupApplier
		Implements ExcelToolbox.Charts.SmartFormat.IStyleApplier

		Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements ExcelToolbox.Charts.SmartFormat.IStyleApplier.ShouldBeApplied
			Return chartStyle.RegularChartSeriesOverlap.HasValue AndAlso chartStyle.RegularChartGapWidth.HasValue
		End Function

		Public Sub ApplyStyle(chart As Microsoft.Office.Interop.Excel.Chart, chartStyle As ChartStyle) Implements ExcelToolbox.Charts.SmartFormat.IStyleApplier.ApplyStyle
			' These checks run before the chart type test, so a missing value throws even for a
			' chart this method would otherwise skip.
			If Not chartStyle.RegularChartSeriesOverlap.HasValue Then Throw New ArgumentNullException("RegularChartSeriesOverlap")
			If Not chartStyle.RegularChartGapWidth.HasValue Then Throw New ArgumentNullException("RegularChartGapWidth")

			Dim allowedChartTypes As New List(Of Microsoft.Office.Interop.Excel.XlChartType)() From {
				Microsoft.Office.Interop.Excel.XlChartType.xlColumnClustered,
				Microsoft.Office.Interop.Excel.XlChartType.xlBarClustered,
				Microsoft.Office.Interop.Excel.XlChartType.xlBarStacked
			}

			If Not allowedChartTypes.Contains(chart.ChartType) Then Exit Sub

			Dim _ChartGroup = chart.TryGetChartGroup
			If _ChartGroup Is Nothing Then Exit Sub

			_ChartGroup.Overlap = chartStyle.RegularChartSeriesOverlap.Value
			_ChartGroup.GapWidth = chartStyle.RegularChartGapWidth.Value
		End Sub

	End Class
End Namespace
