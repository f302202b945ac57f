Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.SmartFormat
    ''' <summary>
    ''' Gives each series the style kept for its place (the first style to the first series, and so
    ''' on, starting again after the last): its data labels' font, fill and outline, and its error
    ''' bars' line. Colours are the chart formatter's own work.
    ''' </summary>
    Public Class SeriesApplier
        Implements IStyleApplier

        Public Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean Implements IStyleApplier.ShouldBeApplied
            Return chartStyle.SerieStyles IsNot Nothing AndAlso chartStyle.SerieStyles.Count > 0
        End Function

        Public Sub ApplyStyle(chart As Chart, chartStyle As ChartStyle) Implements IStyleApplier.ApplyStyle
            Dim index As Integer = 0
            For Each series As Series In DirectCast(chart.SeriesCollection(), SeriesCollection)
                Dim seriesStyle As SeriesStyle = chartStyle.SerieStyles(index Mod chartStyle.SerieStyles.Count)
                index += 1
                If seriesStyle Is Nothing Then Continue For
                If series.HasDataLabels Then
                    Dim labels = DirectCast(series.DataLabels(), DataLabels)
                    seriesStyle.DataLabelFont?.ApplyFormatToChartFont(labels.Font)
                    labels.Format.Fill.Visible = seriesStyle.FillVisibility
                    If seriesStyle.FillVisibility = Microsoft.Office.Core.MsoTriState.msoTrue Then labels.Format.Fill.ForeColor.RGB = seriesStyle.DataLabelBackgroundRGB
                    seriesStyle.DataLabelBorder?.ApplyToChartPart(labels.Format)
                End If
                If series.HasErrorBars Then seriesStyle.ErrorBarBorder?.ApplyToChartPart(series.ErrorBars.Format)
            Next
        End Sub
    End Class
End Namespace
