' Contract over Excel data on the clipboard: checking for importable data and whether its workbook
' needs saving, saving it, and getting the importable element. Saving returns a SaveResult, whose
' zero value is Ok.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements

Namespace Tools.WindowsAPI.ClipboardAPI
Public Interface IExcelClipboardReader

  Function ContainsImportableDataFromExcel() As Boolean

  Function WorkbookNeedToBeSaved() As Boolean

  Function SaveWorkbook() As SaveResult

  Function GetExcelImportableElement() As IImportableExcelElement

  Enum SaveResult
    Ok
    NoExcelElementInClipboard
    UserDidntSave
  End Enum

End Interface
End Namespace
