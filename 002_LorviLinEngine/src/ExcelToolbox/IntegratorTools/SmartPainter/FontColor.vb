' Copies the font color of a source range to a destination range when the painter's FontColor flag
' is set.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Friend Class FontColor
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As MsExcel.Range, destination As MsExcel.Range) Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            CopyFontColorFormat(source.Font, destination.Font)
        End Sub


        Private Shared Sub CopyFontColorFormat(sourceFont As MsExcel.Font, destinationFont As MsExcel.Font)
            ' Automatic and none are color indexes with no RGB value behind them, so they are
            ' copied as indexes; any other color is copied as its RGB Color, which keeps colors
            ' outside the palette.
            If sourceFont.ColorIndex = MsExcel.XlColorIndex.xlColorIndexAutomatic OrElse sourceFont.ColorIndex = MsExcel.XlColorIndex.xlColorIndexNone Then
                destinationFont.ColorIndex = sourceFont.ColorIndex
            Else
                destinationFont.Color = sourceFont.Color
            End If
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.FontColor
        End Function
    End Class
End Namespace
