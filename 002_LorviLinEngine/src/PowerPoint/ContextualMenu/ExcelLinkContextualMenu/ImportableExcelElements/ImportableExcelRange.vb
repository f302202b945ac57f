' Offers a multi-cell Excel range as an import source, always exported as an image. The
' destination is ignored. Range state is recorded only when hidden cells must be preserved.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Public Class ImportableExcelRange
    Implements IImportableExcelElement

    Private ReadOnly _sourceRange As Range

    Public Sub New(sourceRange As Range)
        _sourceRange = sourceRange
    End Sub

    Public Function GetImportSource(destSelection As IDestAppSelection, options As ExportOptions) As IImportSource _
        Implements IImportableExcelElement.GetImportSource
        Dim rangeState As InitialRangeState = Nothing
        If options.PreserveHiddenCells Then
            ' The initial state is captured from the full range only when PreserveHiddenCells is
            ' set; otherwise Nothing is passed on.
            rangeState = InitialRangeState.FromFullRange(_sourceRange, _sourceRange.Application)
        End If
        Return ImportSource.GetRangeSource(_sourceRange, TextExportType.Image, Nothing, rangeState)
    End Function

    Public Function GetExcelElementType() As ExcelElementType Implements IImportableExcelElement.GetExcelElementType
        Return ExcelElementType.Range
    End Function

    Public Function GetParentWorkbook() As Workbook Implements IImportableExcelElement.GetParentWorkbook
        Return _sourceRange.ParentWorkbook()
    End Function
End Class
End Namespace
