' Copies only the font face name from source to destination; size and color are handled by their
' own copiers, so each can be toggled separately.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class FontCopier
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            destination.Font.Name = source.Font.Name
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.Font
        End Function
    End Class
End Namespace
