' Describes a solid fill as a color style plus a transparency and applies it to a PowerPoint
' FillFormat.
Imports System
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<Serializable>
<SerializedIn("TableStyleFileLoader", Method.Deserialize, "In PowerPoint Table Styles files")>
Public Class FillStyle
    Implements IFillStyle

    <JsonConverter(GetType(JsonIColorStyleConverter))>
    Public ReadOnly Property ColorStyle As IColorStyle Implements IFillStyle.ColorStyle

    Public ReadOnly Property Transparency As Single Implements IFillStyle.Transparency

    Public Sub New(colorStyle As IColorStyle, transparency As Single)
        Me.ColorStyle = colorStyle
        Me.Transparency = transparency
    End Sub

    ''' <summary>
    ''' The fill is always made solid and given the transparency, but the color is set only when
    ''' transparency is below 1. For example, 0.4 applies ColorStyle, while 1 leaves the fore color
    ''' untouched. A Nothing ColorStyle is skipped.
    ''' </summary>
    Public Sub ApplyTo(fillFormat As FillFormat) Implements IFillStyle.ApplyTo
        fillFormat.Solid()
        fillFormat.Transparency = Transparency
        If Transparency < 1 Then
            ColorStyle?.ApplyTo(fillFormat.ForeColor)
        End If
    End Sub

    ''' <summary>
    ''' Matches any IFillStyle, not only FillStyle, and compares ColorStyle alone, so two fills that
    ''' differ only in transparency are equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As IFillStyle = TryCast(obj, IFillStyle)
        If other Is Nothing Then
            Return False
        End If
        Return Object.Equals(ColorStyle, other.ColorStyle)
    End Function

    Protected Overloads Function Equals(other As FillStyle) As Boolean
        Return Object.Equals(ColorStyle, other.ColorStyle)
    End Function

    ''' <summary>
    ''' Built from ColorStyle alone, returning 0 when it is Nothing, so fills that Equals treats as
    ''' equal hash alike.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        If ColorStyle Is Nothing Then
            Return 0
        End If

        Return ColorStyle.GetHashCode()
    End Function

End Class

End Namespace
