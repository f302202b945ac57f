' Stores a colour as hex text produced by ColorConverter and applies it to a PowerPoint
' ColorFormat by converting it back to an OLE colour. All three factories run the same
' ConvertRgbToHtml conversion on the integer they receive, and equality and hashing use only that
' text.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Style.Colors

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
    <Serializable>
    <SerializedIn("TableStyleFileLoader", Common.Attributes.Method.Import, "In PowerPoint Table Styles files")>
    Public Class RgbColorStyle
        Implements IColorStyle

        ''' <summary>
        ''' Holds the hex text produced by ConvertRgbToHtml; ApplyTo passes it to HexaToColorOle, so
        ''' it must be in a form that method reads.
        ''' </summary>
        Public Property RGB As String

        Public Shared Function FromArgb(argb As Integer) As RgbColorStyle
            Return New RgbColorStyle() With {
                .RGB = ColorConverter.ConvertRgbToHtml(argb)
            }
        End Function

        Public Shared Function FromColorFormat(colorFormat As Microsoft.Office.Interop.PowerPoint.ColorFormat) As RgbColorStyle
            Return New RgbColorStyle() With {
                .RGB = ColorConverter.ConvertRgbToHtml(colorFormat.RGB)
            }
        End Function

        Public Shared Function FromOle(oleColor As Integer) As RgbColorStyle
            Return New RgbColorStyle() With {
                .RGB = ColorConverter.ConvertRgbToHtml(oleColor)
            }
        End Function

        Public Sub ApplyTo(color As Microsoft.Office.Interop.PowerPoint.ColorFormat) Implements IColorStyle.ApplyTo
            color.RGB = ColorConverter.HexaToColorOle(RGB)
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim otherStyle As RgbColorStyle = TryCast(obj, RgbColorStyle)
            If otherStyle Is Nothing Then
                Return False
            End If
            Return RGB = otherStyle.RGB
        End Function

        Protected Overloads Function Equals(other As RgbColorStyle) As Boolean
            Return String.Equals(RGB, other.RGB)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' A Nothing RGB hashes to 0, in line with Equals, where two Nothing values compare
            ' equal.
            If RGB Is Nothing Then Return 0
            Return RGB.GetHashCode()
        End Function

    End Class
End Namespace
