Imports Microsoft.Office.Interop.Excel

Namespace Excel.Modeling.Clean
    ''' <summary>What the clean operations can do with the workbook's file.</summary>
    Friend NotInheritable Class CleanWorkbookManager
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The clean works on the Open XML package of the saved file (xlsx, xlsm, xltx, xltm):
        ''' only such a file's size tells what the clean saved.
        ''' </summary>
        Public Shared Function FileFormatIsNativelySupportedForCleanOperations(fileFormat As XlFileFormat) As Boolean
            Select Case fileFormat
                Case XlFileFormat.xlOpenXMLWorkbook, XlFileFormat.xlOpenXMLWorkbookMacroEnabled,
                     XlFileFormat.xlOpenXMLTemplate, XlFileFormat.xlOpenXMLTemplateMacroEnabled
                    Return True
                Case Else
                    Return False
            End Select
        End Function
    End Class
End Namespace
