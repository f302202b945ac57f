' Captures a shape's size and its edge and center coordinates at one moment, and can later write
' the size and position back onto a shape. Instances come only from FromShape, because the
' constructor is private. ApplySizeAndPositionTo restores Left and Top first, then Width and
' Height. Right, HorizontalCenter, Bottom and VerticalMiddle are stored but never written back;
' they follow from the restored values.
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.ShapeSnapshot
Public Class ShapeSizeAndPosition
    Public Property Width As Single
    Public Property Height As Single
    Public Property Left As Single
    Public Property HorizontalCenter As Single
    Public Property Right As Single
    Public Property Top As Single
    Public Property VerticalMiddle As Single
    Public Property Bottom As Single

    Private Sub New(shape As Shape)
        Width = shape.Width
        Height = shape.Height
        Left = shape.Left
        HorizontalCenter = shape.HorizontalCenter
        Right = shape.Right
        Top = shape.Top
        VerticalMiddle = shape.VerticalMiddle
        Bottom = shape.Bottom
    End Sub

    Public ReadOnly Property WidthHeightRatio As Single
        Get
            ' Single division, so a 200 by 100 snapshot gives 2, a zero Height gives infinity and
            ' 0 by 0 gives NaN, never an exception.
            Return Width / Height
        End Get
    End Property

    Public Shared Function FromShape(shape As Shape) As ShapeSizeAndPosition
        Return New ShapeSizeAndPosition(shape)
    End Function

    Public Sub ApplySizeAndPositionTo(shape As Shape)
        shape.Left = Left
        shape.Top = Top

        ' The aspect lock is turned off so that setting Width does not rescale Height before the
        ' stored Height is written; Finally puts the original lock back even if a setter throws.
        Dim initialLockAspectRatio = shape.LockAspectRatio
        Try
            shape.LockAspectRatio = MsoTriState.msoFalse
            shape.Width = Width
            shape.Height = Height
        Finally
            shape.LockAspectRatio = initialLockAspectRatio
        End Try
    End Sub
End Class
End Namespace
