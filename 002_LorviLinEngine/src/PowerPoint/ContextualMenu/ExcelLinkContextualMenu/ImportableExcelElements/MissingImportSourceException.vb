' Raised by the decorator when building an import source fails.
Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Public Class MissingImportSourceException
    Inherits Exception

    Public Sub New()
    End Sub
End Class
End Namespace
