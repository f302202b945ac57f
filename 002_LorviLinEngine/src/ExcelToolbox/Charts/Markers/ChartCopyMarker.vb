Namespace ExcelToolbox.Charts.Markers

    ''' <summary>
    ''' Tags a chart that is being copied or cut with the workbook it comes from, so that the copy
    ''' carries its origin wherever it is pasted.
    ''' </summary>
    Friend Module ChartCopyMarker

        Private Const CopyMarker As String = "LorviLinCopyMarker"

        Public Sub MarkChartForCopy(chart As Microsoft.Office.Interop.Excel.Chart)
            ChartMarker.MarkChart(chart, CopyMarker, chart.Application.ActiveWorkbook?.FullName)
        End Sub
    End Module
End Namespace
