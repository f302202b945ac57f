' Places a picture at another shape's top-left corner, shifted diagonally by ShiftOffset points
' for each step of shiftCount, at the size the base class resets.
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service.ImagePosition
    Public Class ShapeImagePositioner
        Inherits ImagePositionerBase

        Private ReadOnly _targetShape As Shape
        
        Public Sub New(originalSize As Size, pictureShape As Shape, targetShape As Shape)
            MyBase.New(originalSize, pictureShape)
            _targetShape = targetShape
        End Sub

        Protected Overrides Sub ComputePosition(shiftCount As Integer)
            ' Example: a target at (100, 50) with shiftCount 2 gives (130, 80); the target's
            ' coordinates are rounded to integers first.
            PictureShape.Left = Convert.ToInt32(_targetShape.Left) + (shiftCount * ShiftOffset)
            PictureShape.Top = Convert.ToInt32(_targetShape.Top) + (shiftCount * ShiftOffset)
        End Sub

    End Class
End Namespace
