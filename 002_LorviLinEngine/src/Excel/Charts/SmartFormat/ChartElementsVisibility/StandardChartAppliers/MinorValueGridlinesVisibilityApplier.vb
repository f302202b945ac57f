' Sets whether minor gridlines appear on the value axis from HasMinorValueGridlines, reaching the
' axis through ChartElementsApplier.ValueAxis.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class MinorValueGridlinesVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve setting returns before the axis is fetched, so the chart keeps its
            ' current minor gridlines.
            If chartStyle.HasMinorValueGridlines = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' An exception from fetching the axis or from the write is swallowed.
            Try
                ChartElementsApplier.ValueAxis(chart).HasMinorGridlines = ChartElements.ToBoolean(chartStyle.HasMinorValueGridlines)
            Catch
            End Try
        End Sub
    End Class
End Namespace
