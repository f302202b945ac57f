' Icons a tracked node can show: none, closed workbook, broken link or array.
Namespace ExcelToolbox.Modeling.SmartTrack
Public Enum Icon

    None
    ClosedWorkbook
    BrokenLink
    Array

End Enum
End Namespace
