' Holds a table cell's vertical anchor and horizontal paragraph alignment, writes both onto a
' TextFrame in ApplyTo, and compares instances by value.
Imports System
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<Serializable>
<SerializedIn("TableStyleFileLoader", Method.Deserialize, "In PowerPoint Table Styles files")>
Public Class AlignmentStyle
    Implements IAlignmentStyle

    Public Sub New()
    End Sub

    Public Sub ApplyTo(textFrame As TextFrame) Implements IAlignmentStyle.ApplyTo
        textFrame.VerticalAnchor = VerticalAlignment
        textFrame.TextRange.ParagraphFormat.Alignment = HorizontalAlignment
    End Sub

    ''' <summary>
    ''' StringEnumConverter stores the enum in JSON by its name rather than its number.
    ''' </summary>
    <JsonConverter(GetType(Converters.StringEnumConverter))>
    Public Property VerticalAlignment As MsoVerticalAnchor Implements IAlignmentStyle.VerticalAlignment

    <JsonConverter(GetType(Converters.StringEnumConverter))>
    Public Property HorizontalAlignment As PpParagraphAlignment Implements IAlignmentStyle.HorizontalAlignment

    ''' <summary>
    ''' Both alignments must match. This overload is reached only after the public Equals has
    ''' confirmed the exact runtime type.
    ''' </summary>
    Protected Overloads Function Equals(other As AlignmentStyle) As Boolean
        Return Object.Equals(VerticalAlignment, other.VerticalAlignment) AndAlso HorizontalAlignment.Equals(other.HorizontalAlignment)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If

        ' An exact runtime type match is required, so a subclass instance never equals a base
        ' instance even when the values are equal.
        If obj.GetType() IsNot Me.GetType() Then
            Return False
        End If

        Return Equals(DirectCast(obj, AlignmentStyle))
    End Function

End Class
End Namespace
