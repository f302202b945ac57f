' Declares read-only access to a chart area's Excel Border and ChartFormat.
Namespace Excel.MiseEnPage.Wrappers
Public Interface IAreaWrapper

    ReadOnly Property Border As Microsoft.Office.Interop.Excel.Border
    ReadOnly Property Format As Microsoft.Office.Interop.Excel.ChartFormat

End Interface
End Namespace
