' Copies one range's fill to another for the smart painter, reporting BackgroundColor as the
' painted property.
Imports LorviLin.Engine.ExcelToolbox
Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.IntegratorTools.SmartPainter
    Class BackgroundColorCopier
        Implements IPropertyCopier

        Friend Sub CopyPropertyFromSourceToDestination(source As Range, destination As Range) _
            Implements IPropertyCopier.CopyPropertyFromSourceToDestination
            CopyBackgroundColorFormat(source.Interior, destination.Interior)
        End Sub

        Friend Function GetPaintedProperty() As PaintedProperty Implements IPropertyCopier.GetPaintedProperty
            Return PaintedProperty.BackgroundColor
        End Function

        ''' <summary>
        ''' Automatic and no-fill states are copied as a colour index so the destination keeps that
        ''' state instead of getting a fixed colour; any other fill is copied as its RGB colour.
        ''' </summary>
        Private Shared Sub CopyBackgroundColorFormat(sourceInterior As Interior, destinationInterior As Interior)
            If sourceInterior.ColorIndex = XlColorIndex.xlColorIndexAutomatic _
                OrElse sourceInterior.ColorIndex = XlColorIndex.xlColorIndexNone Then
                destinationInterior.ColorIndex = sourceInterior.ColorIndex
            Else
                destinationInterior.Color = sourceInterior.Color
            End If
        End Sub
    End Class
End Namespace
