' Copies the source column width to the destination; ColumnWidth belongs to whole columns, so
' every column the destination spans takes that width.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Class WidthCopier
        Implements IPropertyCopier

        Public Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            destination.ColumnWidth = source.ColumnWidth
        End Sub

        Public Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.Width
        End Function
    End Class
End Namespace
