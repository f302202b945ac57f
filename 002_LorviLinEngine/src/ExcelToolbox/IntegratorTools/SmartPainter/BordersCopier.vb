' Copies the four outer edge borders of a source range onto a destination range. The Borders
' overload picks out each edge and passes the pair of single Border objects to the Border
' overload, which copies the line style and, for a visible line only, its color and weight.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class BordersCopier
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            CopyBorderFormat(source.Borders, destination.Borders)
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.Borders
        End Function

        Private Shared Sub CopyBorderFormat(sourceBorders As MsExcel.Borders, destinationBorders As MsExcel.Borders)
            ' Inside and diagonal borders are not in this list, so the destination keeps whatever
            ' it already has for them.
            Dim borders As New List(Of MsExcel.XlBordersIndex) From {
                MsExcel.XlBordersIndex.xlEdgeBottom,
                MsExcel.XlBordersIndex.xlEdgeLeft,
                MsExcel.XlBordersIndex.xlEdgeRight,
                MsExcel.XlBordersIndex.xlEdgeTop}
            borders.ForEach(
                Sub(b)
                    CopyBorderFormat(sourceBorders(b), destinationBorders(b))
                End Sub)
        End Sub

        Private Shared Sub CopyBorderFormat(sourceBorder As MsExcel.Border, destinationBorder As MsExcel.Border)
            destinationBorder.LineStyle = sourceBorder.LineStyle
            ' Line style is assigned first, so a source edge with no line also clears the
            ' destination edge; color and weight are then skipped.
            If CInt(sourceBorder.LineStyle) = MsExcel.Constants.xlNone Then Return
            destinationBorder.Color = sourceBorder.Color
            destinationBorder.Weight = sourceBorder.Weight
        End Sub
    End Class
End Namespace
