' Represents a colour as a theme colour index adjusted by tint/shade and brightness, captured from
' a PowerPoint ColorFormat or loaded from a style file, and writes those three values back. The
' public Equals tolerates tiny float differences through AlmostEquals, while the protected
' overload compares exactly.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports Office = Microsoft.Office.Core

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
    <Serializable>
    <SerializedIn("TableStyleFileLoader", Common.Attributes.Method.Import, "In PowerPoint Table Styles files")>
    Public Class ThemeColorStyle
        Implements IColorStyle

        Public Property Brightness As Single
        <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public Property ThemeColorIndex As Office.MsoThemeColorIndex?
        Public Property TintAndShade As Single

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies the three values from the source format, taking the index from ObjectThemeColor.
        ''' </summary>
        Public Sub New(colorFormat As Microsoft.Office.Interop.PowerPoint.ColorFormat)
            ThemeColorIndex = colorFormat.ObjectThemeColor
            TintAndShade = colorFormat.TintAndShade
            Brightness = colorFormat.Brightness
        End Sub

        Public Sub ApplyTo(color As Microsoft.Office.Interop.PowerPoint.ColorFormat) Implements IColorStyle.ApplyTo
            color.ObjectThemeColor = ThemeColorIndex.Value
            color.TintAndShade = TintAndShade
            color.Brightness = Brightness
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim otherStyle As ThemeColorStyle = TryCast(obj, ThemeColorStyle)
            If otherStyle Is Nothing Then
                Return False
            End If

            Return Nullable.Equals(ThemeColorIndex, otherStyle.ThemeColorIndex) AndAlso
                   TintAndShade.AlmostEquals(otherStyle.TintAndShade) AndAlso
                   Brightness.AlmostEquals(otherStyle.Brightness)

        End Function

        Protected Overloads Function Equals(other As ThemeColorStyle) As Boolean
            Return Brightness.Equals(other.Brightness) AndAlso
                   ThemeColorIndex.Equals(other.ThemeColorIndex) AndAlso
                   TintAndShade.Equals(other.TintAndShade)
        End Function

        ''' <summary>
        ''' An empty ThemeColorIndex contributes the Nullable hash of 0; the fields are combined
        ''' with the same multiply-by-397, Mod Integer.MaxValue step used by the other style
        ''' classes.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim hash = Brightness.GetHashCode()
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor ThemeColorIndex.GetHashCode()
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor TintAndShade.GetHashCode()
            Return hash
        End Function
    End Class
End Namespace
