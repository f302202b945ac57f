' Turns the value axis on or off from HasValueAxis by writing chart.HasAxis for xlValue, without
' passing an axis group argument.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers
    Public Class ValueAxisVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve setting returns before any change.
            If chartStyle.HasValueAxis = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            ' Exceptions from Excel are discarded.
            Try
                chart.HasAxis(XlAxisType.xlValue) = ChartElements.ToBoolean(chartStyle.HasValueAxis)
            Catch
            End Try
        End Sub
    End Class
End Namespace
