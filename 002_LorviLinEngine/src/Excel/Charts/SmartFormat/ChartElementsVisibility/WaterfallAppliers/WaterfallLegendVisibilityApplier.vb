' Handles legend visibility for waterfall charts: the empty method body leaves the legend as it
' is, whatever HasLegend holds.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility.WaterfallAppliers
    Public Class WaterfallLegendVisibilityApplier
        Implements IChartElementVisibilityApplier

        Public Sub TryApplyVisibility(chart As Chart, chartStyle As ChartStyle) Implements IChartElementVisibilityApplier.TryApplyVisibility
        End Sub
    End Class
End Namespace
