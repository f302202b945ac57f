' Writes the category axis minor gridline flag for waterfall charts from
' HasMinorCategoryGridlines.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.WaterfallAppliers
    Public Class WaterfallMinorCategoryGridlinesVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' No PreserveExcelDefaultVisibility check comes first, so every setting value, that
            ' one included, is converted by ChartElements.ToBoolean and written.
            Try
                ChartElementsApplier.CategoryAxis(chart).HasMinorGridlines = ChartElements.ToBoolean(chartStyle.HasMinorCategoryGridlines)
            Catch
            End Try
        End Sub
    End Class
End Namespace
