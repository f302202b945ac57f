' Copies the font size of the source range to the destination range, leaving the face name and
' color untouched so each can be toggled separately in the painter.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class FontSizeCopier
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            destination.Font.Size = source.Font.Size
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.FontSize
        End Function
    End Class
End Namespace
