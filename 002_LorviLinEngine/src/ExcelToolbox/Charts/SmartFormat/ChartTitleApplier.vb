Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.SmartFormat
    ''' <summary>Gives the chart's title the style's font, fill, outline and place.</summary>
    Public Class ChartTitleApplier
        Implements IStyleApplier

        Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements IStyleApplier.ShouldBeApplied
            Return chartStyle.ChartTitleFont IsNot Nothing
        End Function

        ''' <summary>
        ''' A chart without a title is left without one. A custom place is the style's left and top;
        ''' otherwise Excel places the title.
        ''' </summary>
        Public Sub ApplyStyle(chart As Chart, chartStyle As ChartStyle) Implements IStyleApplier.ApplyStyle
            If Not chart.HasTitle Then Return
            Dim title As ChartTitle = chart.ChartTitle
            chartStyle.ChartTitleFont.ApplyFormatToChartFont(title.Font)
            LegendApplier.ApplyFillAndLine(title.Format, chartStyle.ChartTitleFillVisibility, chartStyle.ChartTitleBackground,
                                           chartStyle.ChartTitleLineVisibility, chartStyle.ChartTitleBorder)
            title.Position = chartStyle.ChartTitlePosition
            If chartStyle.ChartTitlePosition = XlChartElementPosition.xlChartElementPositionCustom Then
                title.Left = chartStyle.ChartTitleLeftPosition
                title.Top = chartStyle.ChartTitleTopPosition
            End If
        End Sub
    End Class
End Namespace
