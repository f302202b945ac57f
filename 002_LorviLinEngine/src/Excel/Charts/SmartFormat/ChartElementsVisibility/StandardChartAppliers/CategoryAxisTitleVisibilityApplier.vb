' Sets whether the category axis shows a title from HasCategoryAxisTitle, reaching the axis
' through ChartElementsApplier.CategoryAxis.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class CategoryAxisTitleVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve value leaves the title as Excel has it and makes no COM call.
            If chartStyle.HasCategoryAxisTitle = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' An exception from fetching the axis or from writing HasTitle is swallowed.
            Try
                ChartElementsApplier.CategoryAxis(chart).HasTitle = ChartElements.ToBoolean(chartStyle.HasCategoryAxisTitle)
            Catch
            End Try
        End Sub
    End Class
End Namespace
