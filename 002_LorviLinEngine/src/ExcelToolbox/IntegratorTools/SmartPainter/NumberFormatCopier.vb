' Copies the source range's number format to the destination, writing it through the
' SetNumberFormat extension from the engine's tools rather than assigning the NumberFormat
' property directly.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class NumberFormatCopier
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            destination.SetNumberFormat(source.NumberFormat)
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.NumberFormat
        End Function
    End Class
End Namespace
