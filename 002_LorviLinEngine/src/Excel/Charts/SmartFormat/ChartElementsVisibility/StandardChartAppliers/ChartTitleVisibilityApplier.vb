' Shows or hides the chart title from the style's HasChartTitle setting by writing chart.HasTitle.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class ChartTitleVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' PreserveExcelDefaultVisibility skips the write entirely, so the current title state
            ' stays.
            If chartStyle.HasChartTitle = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Errors from Excel are caught and dropped.
            Try
                chart.HasTitle = ChartElements.ToBoolean(chartStyle.HasChartTitle)
            Catch
            End Try
        End Sub
    End Class
End Namespace
