' Wraps an Excel file's bytes with the extension they are published under, chosen in one of three
' ways: from the source workbook's format for templates, fixed as .xlsx for plain workbooks, or
' taken from a cached storage unit's content file. Each constructor reads the whole file into
' memory when it runs, so the file must already exist and be readable at that point.
Imports Microsoft.Office.Interop

Namespace LibraryV2.Publish.Documents
    Friend Class ExcelContent
        Inherits PublishableContent

        Public Shared Function AsTemplate(workbook As MsExcel.Workbook, file As System.IO.FileInfo) As ExcelContent
            Return New ExcelContent(workbook, file)
        End Function

        Public Shared Function AsOpenXmlWorkbook(file As System.IO.FileInfo) As ExcelContent
            Return New ExcelContent(".xlsx", file)
        End Function

        Private Sub New(workbook As MsExcel.Workbook, file As System.IO.FileInfo)
            MyBase.New(System.IO.File.ReadAllBytes(file.FullName), GetTemplateExtension(workbook))
        End Sub

        Private Sub New(extension As String, file As System.IO.FileInfo)
            MyBase.New(System.IO.File.ReadAllBytes(file.FullName), extension)
        End Sub

        ''' <summary>
        ''' Only macro-enabled Open XML workbooks map to .xltm; every other format falls back to
        ''' .xltx.
        ''' </summary>
        Private Shared Function GetTemplateExtension(sourceWorkbook As MsExcel.Workbook) As String
            If sourceWorkbook.FileFormat = MsExcel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled Then Return ".xltm"
            Return ".xltx"
        End Function

        Public Sub New(cachedStorageUnit As LibraryV2.Storage.LocalCache.ICachedStorageUnit)
            MyBase.New(System.IO.File.ReadAllBytes(cachedStorageUnit.GetContentFile.FullName), cachedStorageUnit.GetContentFile.Extension)
        End Sub

    End Class
End Namespace
