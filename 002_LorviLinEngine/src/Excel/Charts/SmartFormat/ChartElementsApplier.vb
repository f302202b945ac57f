' Helpers that fetch a chart's primary value and category axes, plus a routine that applies
' element visibility by running every applier the factory creates for the chart.
Imports LorviLin.Common.Extensions

Namespace Excel.Charts.SmartFormat
Public Module ChartElementsApplier

    ''' <summary>
    ''' Axes returns Object, hence the cast to Axis; only the primary axis group is read.
    ''' </summary>
    Public Function ValueAxis(chart As Microsoft.Office.Interop.Excel.Chart) As Microsoft.Office.Interop.Excel.Axis
        Return DirectCast(chart.Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axis)
    End Function


    Public Function CategoryAxis(chart As Microsoft.Office.Interop.Excel.Chart) As Microsoft.Office.Interop.Excel.Axis
        Return DirectCast(chart.Axes(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Microsoft.Office.Interop.Excel.Axis)
    End Function

    ''' <summary>
    ''' Applies the visibility for Major Horizontal GridLines, Categories, and Legend Keys
    ''' </summary>
    ''' <param name="chart">Chart</param>
    ''' <param name="chartStyle">Applied ChartStyle</param>
    Public Sub ApplyAllChartElements(chart As Microsoft.Office.Interop.Excel.Chart, chartStyle As ExcelToolbox.Formatting.ChartStyle)
        Dim Appliers = ChartElementsVisibility.ChartElementVisibilityApplierFactory.CreateAllAppliers(chart)
        ' Appliers run in the order the factory returns them. Each one receives the same chart and
        ' style, and its TryApplyVisibility decides whether anything changes.
        Appliers.ForEach(
            Sub(applier)
                applier.TryApplyVisibility(chart, chartStyle)
            End Sub)
    End Sub

End Module
End Namespace
