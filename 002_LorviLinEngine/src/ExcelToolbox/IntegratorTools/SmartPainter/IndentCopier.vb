' Copies the source range's cell indent level onto the destination range when the painter's Indent
' flag is set, without touching alignment or other formatting.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class IndentCopier
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            destination.IndentLevel = source.IndentLevel
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.Indent
        End Function
    End Class
End Namespace
