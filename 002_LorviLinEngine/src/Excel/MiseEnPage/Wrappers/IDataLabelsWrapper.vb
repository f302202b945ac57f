' Declares read-only access to the Excel ChartFormat, Font and Interior of a set of data labels.
Namespace Excel.MiseEnPage.Wrappers
Public Interface IDataLabelsWrapper

    ReadOnly Property Format As Microsoft.Office.Interop.Excel.ChartFormat
    ReadOnly Property Font As Microsoft.Office.Interop.Excel.Font
    ReadOnly Property Interior As Microsoft.Office.Interop.Excel.Interior

End Interface
End Namespace
