' Declares a range format that can be applied to an Excel Range or tested for on it.
Namespace ExcelToolbox.Formatting
Public Interface IRangeFormatting

    Sub ApplyFormat(rng As Microsoft.Office.Interop.Excel.Range)
    Function IsAlreadyAppliedToRange(rng As Microsoft.Office.Interop.Excel.Range) As Boolean

End Interface
End Namespace
