' Describes one table-cell border line (transparency, dash style, weight and optional colour) that
' is loaded from table style files and written onto a PowerPoint LineFormat. ApplyTo always sets
' transparency first and stops there when the line is fully transparent. Equals follows the same
' rule, so any two fully transparent borders count as equal whatever their other values.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports Office = Microsoft.Office.Core

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
    <Serializable>
    <SerializedIn("TableStyleFileLoader", Common.Attributes.Method.Import, "In PowerPoint Table Styles files")>
    Public Class BorderStyle
        Implements IBorderStyle

        ''' <summary>
        ''' Transparency value treated as fully transparent; it is compared with AlmostEquals, not
        ''' exact equality.
        ''' </summary>
        Private Const Transparent As Single = 1.0F

        ''' <summary>
        ''' Shared instance meaning "no visible border"; only Transparency is set, so dash style,
        ''' weight and colour keep their defaults and ApplyTo never writes them.
        ''' </summary>
        <NonSerialized>
        Public Shared ReadOnly NoBorder As New BorderStyle With {
            .Transparency = 1
        }

        Public Property Transparency As Single
        <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
        Public Property DashStyle As Office.MsoLineDashStyle
        Public Property Weight As Single

        <Newtonsoft.Json.JsonConverter(GetType(JsonIColorStyleConverter))>
        Public Property Color As IColorStyle

        Public Sub ApplyTo(border As Microsoft.Office.Interop.PowerPoint.LineFormat) Implements IBorderStyle.ApplyTo
            border.Transparency = Transparency
            If ShouldBeTransparent() Then Return

            border.DashStyle = DashStyle
            border.Weight = Weight

            ' A missing colour leaves the line's existing fore colour as it is.
            If Color Is Nothing Then Return
            Color.ApplyTo(border.ForeColor)
        End Sub

        Private Function ShouldBeTransparent() As Boolean
            Return Transparency.AlmostEquals(Transparent)
        End Function

        Protected Overloads Function Equals(other As BorderStyle) As Boolean
            If other Is Nothing Then
                Return False
            End If

            If Not Transparency.AlmostEquals(other.Transparency) Then
                Return False
            End If

            ' Transparencies already match here, so two fully transparent borders are equal
            ' without looking at weight, dash or colour.
            If ShouldBeTransparent() Then
                Return True
            End If

            Return Weight.AlmostEquals(other.Weight) AndAlso
                   DashStyle = other.DashStyle AndAlso
                   Equals(Color, other.Color)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim typedObj As BorderStyle = TryCast(obj, BorderStyle)
            Return Equals(typedObj)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim hash = Transparency.GetHashCode()
            ' Multiplying in Long and taking Mod Integer.MaxValue keeps the value inside Integer
            ' range before CInt; for example, 10 becomes 3970, which is then Xor-ed with the dash
            ' style value.
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor DashStyle
            hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Weight.GetHashCode()

            If Not Color Is Nothing Then
                hash = CInt((hash * 397L) Mod Integer.MaxValue) Xor Color.GetHashCode()
            End If

            Return hash
        End Function
    End Class
End Namespace
