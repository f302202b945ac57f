' Offers a chart embedded in a worksheet as an import source. It behaves exactly like the chart
' sheet element: it ignores destination and options and reports the same Chart type. Code that
' branches on the element type therefore cannot tell the two apart.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Public Class ImportableExcelEmbeddedChart
    Implements IImportableExcelElement

    Private ReadOnly _chart As Chart

    Public Sub New(chart As Chart)
        _chart = chart
    End Sub

    Public Function GetImportSource(destSelection As IDestAppSelection, options As ExportOptions) As IImportSource _
        Implements IImportableExcelElement.GetImportSource
        Return ImportSource.GetChartSource(_chart, Nothing)
    End Function

    Public Function GetExcelElementType() As ExcelElementType Implements IImportableExcelElement.GetExcelElementType
        Return ExcelElementType.Chart
    End Function

    Public Function GetParentWorkbook() As Workbook Implements IImportableExcelElement.GetParentWorkbook
        Return _chart.GetWorkbook()
    End Function
End Class
End Namespace
