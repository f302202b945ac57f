Imports System.IO
Imports Microsoft.Office.Interop.Excel

Namespace Tools.TemporaryDocument

    ''' <summary>
    ''' A copy of a workbook as it stands now, saved into a temporary file with the extension of the
    ''' workbook's own file (the workbook itself keeps its file); deleted when disposed.
    ''' </summary>
    Public Class TemporaryWorkbookTemplateCopy
        Inherits TemporaryDocumentFile

        Public Sub New(sourceWorkbook As Workbook)
            MyBase.New(ExtensionOf(sourceWorkbook))
            sourceWorkbook.SaveCopyAs(File.FullName)
        End Sub

        Protected Overrides Sub CloseDocument()
        End Sub

        Private Shared Function ExtensionOf(workbook As Workbook) As String
            Dim extension As String = Path.GetExtension(workbook.FullName)
            Return If(String.IsNullOrEmpty(extension), ".xlsx", extension)
        End Function

    End Class

End Namespace
