' Turns the primary value axis of a waterfall chart on or off from the style's HasValueAxis
' setting.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.WaterfallAppliers
    Public Class WaterfallValueAxisVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' The preserve setting leaves the axis as Excel has it.
            If chartStyle.HasValueAxis = ChartElements.ChartElementVisibility.PreserveExcelDefaultVisibility Then
                Return
            End If

            Try
                ' The axis group is named explicitly as xlPrimary, and exceptions from the write
                ' are discarded.
                chart.HasAxis(XlAxisType.xlValue, XlAxisGroup.xlPrimary) = ChartElements.ToBoolean(chartStyle.HasValueAxis)
            Catch
            End Try
        End Sub
    End Class
End Namespace
