' Declares a save prompt for a workbook that uses caller-supplied title, body and confirm texts.
Namespace ExcelToolbox.Helpers
Public Interface IWorkbookSaveHelper

    Function AskUserToSaveIfNeeded(workbook As Microsoft.Office.Interop.Excel.Workbook, title As String, body As String, confirm As String) As Boolean

End Interface
End Namespace
