' Resets a picture shape to its stored original size, locks its aspect ratio, then lets a subclass
' resize and move it. PositionImage fixes the order: size reset, aspect lock, ComputeSize, then
' ComputePosition; both hooks do nothing unless overridden.
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service.ImagePosition
    Public MustInherit Class ImagePositionerBase

        Protected ReadOnly PictureShape As Shape
        Protected ReadOnly OriginalSize As Size
        Protected Const ShiftOffset As Integer = 15
        
        Public Sub New(originalSize As Size, pictureShape As Shape)
            Me.OriginalSize = originalSize
            Me.PictureShape = pictureShape
        End Sub

        Protected Overridable Sub ComputeSize()
        End Sub

        Protected Overridable Sub ComputePosition(shiftCount As Integer)
        End Sub
        
        Public Sub PositionImage(shiftCount As Integer)
            PictureShape.Width = OriginalSize.Width
            PictureShape.Height = OriginalSize.Height

            ' Locked before ComputeSize so that setting only Width or Height also scales the other
            ' dimension.
            PictureShape.LockAspectRatio = MsoTriState.msoTrue

            ComputeSize()
            ComputePosition(shiftCount)
        End Sub
        
    End Class
End Namespace
