' Sets whether minor gridlines appear on the category axis from HasMinorCategoryGridlines,
' reaching the axis through ChartElementsApplier.CategoryAxis.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class MinorCategoryGridlinesVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve setting returns before the axis is fetched, so Excel's minor gridlines
            ' stay unchanged.
            If chartStyle.HasMinorCategoryGridlines = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Any exception from fetching the axis or writing the flag is swallowed.
            Try
                ChartElementsApplier.CategoryAxis(chart).HasMinorGridlines = ChartElements.ToBoolean(chartStyle.HasMinorCategoryGridlines)
            Catch
            End Try
        End Sub
    End Class
End Namespace
