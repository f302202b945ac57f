' Holds one setting: whether existing borders are preserved.
Namespace ExcelToolbox.Formatting
Public Interface IExcelBordersSettings

    Property PreserveExistingBorders As Boolean

End Interface
End Namespace
