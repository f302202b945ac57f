' Shows or hides the legend from the style's HasLegend setting by writing chart.HasLegend.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class LegendVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve value returns early, so Excel's existing legend state is left alone.
            If chartStyle.HasLegend = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Failures from the COM write are swallowed.
            Try
                chart.HasLegend = ChartElements.ToBoolean(chartStyle.HasLegend)
            Catch
            End Try
        End Sub
    End Class
End Namespace
