' Offers a single Excel cell as an import source, exported either as text or as an image depending
' on the options and the destination.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Public Class ImportableExcelCell
    Implements IImportableExcelElement

    Private ReadOnly _sourceRange As Range

    Public Sub New(sourceRange As Range)
        _sourceRange = sourceRange
    End Sub

    Public Function GetImportSource(destSelection As IDestAppSelection, options As ExportOptions) As IImportSource _
        Implements IImportableExcelElement.GetImportSource
        ' Text is chosen only when the options do not ask for a resize before export and the
        ' destination accepts text. If a resize is requested, the cell is exported as an image
        ' regardless of the destination.
        Dim exportType As TextExportType = If(Not options.ResizeBeforeExport AndAlso
                                              destSelection.IsCompatibleWithTextExport(),
                                              TextExportType.Text,
                                              TextExportType.Image)

        Return ImportSource.GetRangeSource(_sourceRange, exportType, Nothing, Nothing)
    End Function

    Public Function GetExcelElementType() As ExcelElementType Implements IImportableExcelElement.GetExcelElementType
        Return ExcelElementType.Cell
    End Function

    Public Function GetParentWorkbook() As Workbook Implements IImportableExcelElement.GetParentWorkbook
        ' The workbook is reached through the range's ParentWorkbook extension.
        Return _sourceRange.ParentWorkbook()
    End Function
End Class
End Namespace
