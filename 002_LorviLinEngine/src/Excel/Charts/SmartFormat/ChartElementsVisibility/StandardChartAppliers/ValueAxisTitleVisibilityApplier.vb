' Sets whether the value axis shows a title from HasValueAxisTitle, reaching the axis through
' ChartElementsApplier.ValueAxis.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class ValueAxisTitleVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve value leaves the title as Excel has it and makes no COM call.
            If chartStyle.HasValueAxisTitle = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Exceptions from fetching the axis or from writing HasTitle are discarded.
            Try
                ChartElementsApplier.ValueAxis(chart).HasTitle = ChartElements.ToBoolean(chartStyle.HasValueAxisTitle)
            Catch
            End Try
        End Sub
    End Class
End Namespace
