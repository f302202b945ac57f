' Declares copying one painted property from a source range to a destination range.
Namespace ExcelToolbox.IntegratorTools.SmartPainter
Public Interface IPropertyCopier

    Sub CopyPropertyFromSourceToDestination(source As Microsoft.Office.Interop.Excel.Range, destination As Microsoft.Office.Interop.Excel.Range)
    Function GetPaintedProperty() As PaintedProperty

End Interface
End Namespace
