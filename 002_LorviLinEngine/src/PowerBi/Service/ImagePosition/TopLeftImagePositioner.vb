' Shrinks a picture to fit within 90% of the slide's width and height, then places it near the
' slide's top-left corner, stepping diagonally for each shiftCount.
Imports System.Drawing
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service.ImagePosition
    Public Class TopLeftImagePositioner
        Inherits ImagePositionerBase

        Private Const MarginPercent As Double = 0.05
        Private ReadOnly Property PageSetup As PageSetup

        Public Sub New(originalSize As Size, pictureShape As Shape, pageSetup As PageSetup)
            MyBase.New(originalSize, pictureShape)
            _PageSetup = pageSetup
        End Sub

        Protected Overrides Sub ComputeSize()
            Dim maxSize As Size = GetMaxSize(PageSetup)

            ' A picture that fits in both dimensions keeps its original size.
            If Not IsPictureOverflowing(OriginalSize, maxSize) Then
                Return
            End If
            
            ' Limits the dimension that overflows by the larger ratio, and the locked aspect ratio
            ' scales the other. Example: 1200x600 against an 864x486 limit gives ratios 1.39 and
            ' 1.23, so Width becomes 864 and Height follows to 432.
            If CDbl(OriginalSize.Width) / maxSize.Width >= CDbl(OriginalSize.Height) / maxSize.Height Then
                PictureShape.Width = maxSize.Width
            Else
                PictureShape.Height = maxSize.Height
            End If
        End Sub

        Private Shared Function IsPictureOverflowing(pictureSize As Size, maxSize As Size) As Boolean
            Return pictureSize.Width > maxSize.Width OrElse pictureSize.Height > maxSize.Height
        End Function


        Private Shared Function GetMaxSize(pageSetup As PageSetup) As Size
            Dim maxWidth As Int32 = CapToMax(pageSetup.SlideWidth)
            Dim maxHeight As Int32 = CapToMax(pageSetup.SlideHeight)
            
            Dim maxSize As Size = New Size(maxWidth, maxHeight)

            Return maxSize
        End Function

        Private Shared Function CapToMax(current As Single) As Int32
            ' Takes 90% of a slide dimension and rounds it to a whole number.
            Return Convert.ToInt32(current * 0.9)
        End Function
        
        Protected NotOverridable Overrides Sub ComputePosition(shiftCount As Integer)
            ' Unlike the shape positioner, even shiftCount 0 is inset: 0 gives (15, 15), 2 gives
            ' (45, 45).
            PictureShape.Left = ShiftOffset * (1 + shiftCount)
            PictureShape.Top = ShiftOffset * (1 + shiftCount)
        End Sub

    End Class
End Namespace
