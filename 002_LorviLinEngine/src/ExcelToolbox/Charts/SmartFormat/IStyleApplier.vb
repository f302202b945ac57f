' Declares one chart style step: ShouldBeApplied decides for each ChartStyle, and ApplyStyle
' formats the Excel chart.
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace ExcelToolbox.Charts.SmartFormat
Public Interface IStyleApplier

    Function ShouldBeApplied(chartStyle As ChartStyle) As Boolean

    Sub ApplyStyle(chart As Microsoft.Office.Interop.Excel.Chart, chartStyle As ChartStyle)

End Interface
End Namespace
