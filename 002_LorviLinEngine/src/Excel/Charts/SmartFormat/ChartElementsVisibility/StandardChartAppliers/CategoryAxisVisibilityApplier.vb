' Turns the chart's category axis on or off from HasCategoryAxis by writing chart.HasAxis for
' xlCategory directly.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class CategoryAxisVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve setting returns before any COM call, so Excel's own choice stays.
            If chartStyle.HasCategoryAxis = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Exceptions from Excel are discarded.
            Try
                chart.HasAxis(XlAxisType.xlCategory) = ChartElements.ToBoolean(chartStyle.HasCategoryAxis)
            Catch
            End Try
        End Sub
    End Class
End Namespace
