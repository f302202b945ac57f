' Wraps another importable element and replaces any exception from GetImportSource with
' MissingImportSourceException. Callers therefore handle a single exception type, which the
' factory turns into a user error message. The element type and the parent workbook are passed
' straight through from the wrapped element.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Public Class ExceptionThrowingImportableExcelElementDecorator
    Implements IImportableExcelElement

    Private ReadOnly _importableExcelElement As IImportableExcelElement

    Public Sub New(importableExcelElement As IImportableExcelElement)
        _importableExcelElement = importableExcelElement
    End Sub

    Public Function GetImportSource(destSelection As IDestAppSelection, options As ExportOptions) As IImportSource _
        Implements IImportableExcelElement.GetImportSource
        Try
            Return _importableExcelElement.GetImportSource(destSelection, options)
        Catch
            Throw New MissingImportSourceException()
        End Try
    End Function

    Public Function GetExcelElementType() As ExcelElementType Implements IImportableExcelElement.GetExcelElementType
        Return _importableExcelElement.GetExcelElementType()
    End Function

    Public Function GetParentWorkbook() As Workbook Implements IImportableExcelElement.GetParentWorkbook
        Return _importableExcelElement.GetParentWorkbook()
    End Function
End Class
End Namespace
