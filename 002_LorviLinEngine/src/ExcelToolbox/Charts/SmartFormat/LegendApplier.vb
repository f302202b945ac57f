Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.SmartFormat
    ''' <summary>Places the chart's legend and gives it the style's font, fill and outline.</summary>
    Public Class LegendApplier
        Implements IStyleApplier

        Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements IStyleApplier.ShouldBeApplied
            Return chartStyle.LegendFont IsNot Nothing
        End Function

        ''' <summary>A chart without a legend is left without one.</summary>
        Public Sub ApplyStyle(chart As Chart, chartStyle As ChartStyle) Implements IStyleApplier.ApplyStyle
            If Not chart.HasLegend Then Return
            Dim legend As Legend = chart.Legend
            legend.Position = chartStyle.LegendPosition
            chartStyle.LegendFont.ApplyFormatToChartFont(legend.Font)
            ApplyFillAndLine(legend.Format, chartStyle.LegendFillVisibility, chartStyle.LegendBackground,
                             chartStyle.LegendLineVisibility, chartStyle.LegendBorder)
        End Sub

        ''' <summary>
        ''' Shared with the chart title: the fill shows the background when the style shows it, the
        ''' outline takes the style's border when the style shows it.
        ''' </summary>
        Friend Shared Sub ApplyFillAndLine(format As ChartFormat, fillVisibility As ShapeVisibility, background As Integer?,
                                           lineVisibility As ShapeVisibility, border As RngBorderItem)
            If fillVisibility IsNot Nothing Then
                format.Fill.Visible = fillVisibility.Visible
                If fillVisibility.Visible = MsoTriState.msoTrue AndAlso background.HasValue Then format.Fill.ForeColor.RGB = background.Value
            End If
            If lineVisibility IsNot Nothing AndAlso lineVisibility.Visible = MsoTriState.msoFalse Then
                format.Line.Visible = MsoTriState.msoFalse
            ElseIf border IsNot Nothing Then
                border.ApplyToChartPart(format)
            End If
        End Sub
    End Class
End Namespace
