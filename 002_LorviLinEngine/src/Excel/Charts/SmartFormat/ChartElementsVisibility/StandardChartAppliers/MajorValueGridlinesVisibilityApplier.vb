' Sets whether major gridlines appear on the value axis from HasMajorValueGridlines, reaching the
' axis through ChartElementsApplier.ValueAxis.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class MajorValueGridlinesVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve setting returns before the axis is fetched, so Excel's gridlines stay
            ' as they are.
            If chartStyle.HasMajorValueGridlines = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Exceptions from fetching the axis or writing the flag are discarded.
            Try
                ChartElementsApplier.ValueAxis(chart).HasMajorGridlines = ChartElements.ToBoolean(chartStyle.HasMajorValueGridlines)
            Catch
            End Try
        End Sub
    End Class
End Namespace
