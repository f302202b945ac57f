' Excel element that can be imported. It builds an import source from a destination selection and
' export options, reports its element kind, and gives its parent workbook.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
    Public Interface IImportableExcelElement
        Function GetImportSource(destSelection As IDestAppSelection, options As ExportOptions) As IImportSource
        Function GetExcelElementType() As ExcelElementType
        Function GetParentWorkbook() As Workbook
    End Interface
End Namespace
