' Declares a support check and a way to open the Excel link manager.
Namespace ExcelExport.UpdateAll.ExcelLinkManagerService
Public Interface IExcelLinkManagerService

    Function IsSupported() As Boolean
    Sub OpenExcelLinkManager()

End Interface
End Namespace
