Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Undo.UndoEntries

    Friend Class ExportAndResizeChartObjectUndoEntry
        Inherits UndoEntry

        ''' <summary>
        ''' Returns the application's active workbook, which need not be the one holding the chart.
        ''' </summary>
        Private Shared Function GetActiveWorkbook(chartObject As ChartObject) As Workbook
            Return chartObject.Application.ActiveWorkbook
        End Function

    End Class

End Namespace
