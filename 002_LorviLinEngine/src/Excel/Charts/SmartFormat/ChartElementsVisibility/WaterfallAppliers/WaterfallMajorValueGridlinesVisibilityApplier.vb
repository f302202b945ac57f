' Writes the value axis major gridline flag for waterfall charts from HasMajorValueGridlines.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.WaterfallAppliers
    Public Class WaterfallMajorValueGridlinesVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
            ' There is no early return on the preserve setting, so every value goes through
            ' ChartElements.ToBoolean and is written to the axis.
            Try
                ChartElementsApplier.ValueAxis(chart).HasMajorGridlines = ChartElements.ToBoolean(chartStyle.HasMajorValueGridlines)
            Catch
            End Try
        End Sub
    End Class
End Namespace
