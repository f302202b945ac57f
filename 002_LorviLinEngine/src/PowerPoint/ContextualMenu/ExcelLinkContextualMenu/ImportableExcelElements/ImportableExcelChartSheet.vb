' Offers a chart sheet as an import source. Both destSelection and options are ignored, so the
' chart source is the same for every destination and every user setting. The element reports its
' type as Chart and finds its workbook through the GetWorkbook extension.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Public Class ImportableExcelChartSheet
    Implements IImportableExcelElement

    Private ReadOnly _chart As Chart

    Public Sub New(sourceChart As Chart)
        _chart = sourceChart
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
