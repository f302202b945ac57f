Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Undo.UndoEntries

    Friend Class ExportAndResizeChartObjectUndoEntry
        Inherits UndoEntry

        ''' <summary>
        ''' Undoing puts the chart object back at the place and size it had when the entry was made;
        ''' the entry is named after the chart object.
        ''' </summary>
        Public Sub New(chartObject As ChartObject)
            MyBase.New(chartObject.Name, GetActiveWorkbook(chartObject))
            Dim left = chartObject.Left, top = chartObject.Top, width = chartObject.Width, height = chartObject.Height
            AddUndoAction(Sub()
                              chartObject.Left = left
                              chartObject.Top = top
                              chartObject.Width = width
                              chartObject.Height = height
                          End Sub)
        End Sub

        ''' <summary>
        ''' Returns the application's active workbook, which need not be the one holding the chart.
        ''' </summary>
        Private Shared Function GetActiveWorkbook(chartObject As ChartObject) As Workbook
            Return chartObject.Application.ActiveWorkbook
        End Function

    End Class

End Namespace
