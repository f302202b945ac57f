' Sets HasDataLabels on each chart series from a style chosen by its position, cycling through the
' style list when there are more series than styles.
Imports LorviLin.Common.Extensions
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class DataLabelsVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            Try
                ' If there are no styles and the chart has series, Mod by zero throws and the
                ' Catch ends the method.
                Dim stylesCount As Integer = chartStyle.SerieStyles.Count
                GetSeries(chart) _
                    .Select(Function(currentSeries, index) New KeyValuePair(Of Series, SeriesStyle)(currentSeries, GetStyleForSerieByIndex(chartStyle, index, stylesCount))) _
                    .Where(Function(kvp) ShouldApplyVisibility(kvp.Value)) _
                    .ForEach(Sub(kvp) kvp.Key.HasDataLabels = ChartElements.ToBoolean(kvp.Value.HasDataLabels))

            Catch
            End Try
        End Sub

        ''' <summary>
        ''' With 5 series and 2 styles, the zero-based indexes 0 to 4 map to styles 0, 1, 0, 1, 0.
        ''' </summary>
        Private Shared Function GetStyleForSerieByIndex(chartStyle As ChartStyle, index As Integer, stylesCount As Integer) As SeriesStyle
            Return chartStyle.SerieStyles(index Mod stylesCount)
        End Function

        ''' <summary>
        ''' Series whose style holds 0 for HasDataLabels are filtered out and keep their current
        ''' labels.
        ''' </summary>
        Private Shared Function ShouldApplyVisibility(style As SeriesStyle) As Boolean
            Return style.HasDataLabels <> 0
        End Function

        ''' <summary>
        ''' Yields series late-bound from the 1-based COM collection, reading Count once before the
        ''' loop.
        ''' </summary>
        Private Shared Iterator Function GetSeries(chart As Chart) As IEnumerable(Of Series)
            Dim allSeries As Object = chart.SeriesCollection()
            Dim seriesCount As Integer = allSeries.Count()
            For i As Integer = 1 To seriesCount
                Yield allSeries(i)
            Next
        End Function
        
    End Class
End Namespace
