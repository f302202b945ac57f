' Two-state visibility of text exports: visible or hidden.
Namespace ExcelExport.HideTextExports.Manager
Public Enum TextExportsVisibility
    Visible
    Hidden
End Enum
End Namespace
