' Stores the four inner text margins of a table cell and copies them onto a TextFrame.
' DummyMarginStyle exposes the same properties, but its ApplyTo changes nothing.
Imports System
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<Serializable>
<SerializedIn("TableStyleFileLoader", Method.Deserialize, "In PowerPoint Table Styles files")>
Public Class MarginStyle
    Implements IMarginStyle

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each side is copied verbatim in points, and no value is validated or clamped.
    ''' </summary>
    Public Sub ApplyTo(textFrame As TextFrame) Implements IMarginStyle.ApplyTo
        textFrame.MarginLeft = Left
        textFrame.MarginRight = Right
        textFrame.MarginTop = Top
        textFrame.MarginBottom = Bottom
    End Sub

    Public Property Left As Single
    Public Property Right As Single
    Public Property Top As Single
    Public Property Bottom As Single

    ''' <summary>
    ''' All four sides must be equal. The Single values are boxed by Object.Equals and compared by
    ''' value.
    ''' </summary>
    Protected Overloads Function Equals(other As MarginStyle) As Boolean
        Return Object.Equals(Left, other.Left) AndAlso
                Object.Equals(Right, other.Right) AndAlso
                Object.Equals(Top, other.Top) AndAlso
                Object.Equals(Bottom, other.Bottom)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If

        ' The exact type check also guards the DirectCast below. For example, a DummyMarginStyle
        ' argument returns False instead of throwing.
        If obj.GetType() IsNot Me.GetType() Then
            Return False
        End If

        Return Equals(DirectCast(obj, MarginStyle))
    End Function

End Class


''' <summary>
''' Keeps margin values, but ApplyTo leaves the text frame unchanged. It has no Equals override, so
''' instances compare by reference.
''' </summary>
Friend Class DummyMarginStyle
    Implements IMarginStyle

    Public Sub ApplyTo(textFrame As TextFrame) Implements IMarginStyle.ApplyTo
    End Sub

    Public Property Left As Single
    Public Property Right As Single
    Public Property Top As Single
    Public Property Bottom As Single

End Class

End Namespace
