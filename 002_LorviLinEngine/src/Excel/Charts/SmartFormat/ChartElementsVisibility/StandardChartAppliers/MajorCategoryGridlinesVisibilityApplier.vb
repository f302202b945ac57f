' Sets whether major gridlines appear on the category axis from HasMajorCategoryGridlines,
' reaching the axis through ChartElementsApplier.CategoryAxis.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class MajorCategoryGridlinesVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' With the preserve setting the axis is not fetched at all.
            If chartStyle.HasMajorCategoryGridlines = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' An exception from fetching the axis or from writing the gridline flag is swallowed.
            Try
                ChartElementsApplier.CategoryAxis(chart).HasMajorGridlines = ChartElements.ToBoolean(chartStyle.HasMajorCategoryGridlines)
            Catch
            End Try
        End Sub
    End Class
End Namespace
