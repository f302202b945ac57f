Namespace Tools.Extensions.PowerPoint
    Public Module PptRgbColorModelHexExtensions

        ''' <summary>
        ''' Converts an hexadecimal RGB color model to a color.
        ''' </summary>
        ''' <param name="rgb">The hexadecimal RGB color model.</param>
        ''' <returns>The color, or an empty color if there is no color model.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetColor(rgb As DocumentFormat.OpenXml.Drawing.RgbColorModelHex) As Color
            ' A missing model yields the default, empty Color rather than throwing, e.g. for a
            ' slot not stored as sRGB.
            If rgb Is Nothing Then
                Return Nothing
            End If
            ' Val holds six hex digits without '#', e.g. "4472C4" becomes "#4472C4".
            Dim hexa As String = "#" & rgb.Val.ToString()
            Return LorviLin.Common.Style.Colors.ColorConverter.HtmlHexaToColor(hexa)
        End Function

    End Module
End Namespace
