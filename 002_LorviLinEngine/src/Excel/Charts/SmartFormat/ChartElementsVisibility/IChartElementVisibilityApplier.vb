' Declares one step that applies a ChartStyle's element visibility to an Excel chart.
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility
Public Interface IChartElementVisibilityApplier

    Sub TryApplyVisibility(chart As Microsoft.Office.Interop.Excel.Chart, chartStyle As ChartStyle)

End Interface
End Namespace
