' Holds a shape's position and size as plain values that can be changed without touching the
' shape, then writes the position back on request. With a shape, the position comes from the given
' left and top or else from the shape. Without one, missing coordinates become 0 and the size is
' empty.
Imports System.Drawing
Imports pp = Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Public Class ShapeSizeAndPositionWrapper

    Friend ReadOnly Shape As pp.Shape
    Friend Location As PointF
    Friend Size As SizeF

    Friend Sub New(Optional ByRef sh As pp.Shape = Nothing, Optional left As Single? = Nothing, Optional top As Single? = Nothing)
        Me.Shape = sh
        If sh IsNot Nothing Then
            Location = New PointF(If(left, Me.Shape.Left), If(top, Me.Shape.Top))
            Size = New SizeF(Me.Shape.Width, Me.Shape.Height)
        Else
            Location = New PointF(left.GetValueOrDefault(), top.GetValueOrDefault())
            Size = New SizeF()
        End If
    End Sub

    ''' <summary>
    ''' Only Location is written back. Size is not applied, and Shape must not be Nothing.
    ''' </summary>
    Friend Sub AppyPosition()
        Me.Shape.Left = Location.X
        Me.Shape.Top = Location.Y
    End Sub

End Class
End Namespace
