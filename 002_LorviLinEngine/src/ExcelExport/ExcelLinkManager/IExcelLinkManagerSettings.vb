' Declares the link manager's two settings: whether it replaces Update All, and the last ViewType
' shown.
Namespace ExcelExport.ExcelLinkManager
Public Interface IExcelLinkManagerSettings
    Property ExcelLinkManagerReplacesUpdateAll As Boolean
    Property ExcelLinkManagerLastView As ViewType
End Interface
End Namespace
