' Position strategy that moves a shape to a container's top-left corner shifted by an offset, then
' shrinks it to fit. Aspect ratio is locked before any resizing, so shrinking one side scales the
' other too.
Imports System.Drawing
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape

Namespace PowerBiV2.Service.PowerPoint
    Public Class TargetPlaceholderStrategy
        Implements IPositionStrategy

        ReadOnly _container As RectangleF
        ReadOnly _offset As Integer

        Public Sub New(container As RectangleF, offset As Integer)
            _container = container
            _offset = offset
        End Sub

        Public Sub Apply(shape As IShape) Implements IPositionStrategy.Apply
            ' Coordinates are rounded before the offset is added: X 10.6 and offset 5 give Left
            ' 16.
            shape.ShapeFormat.Left = Convert.ToInt32(_container.X) + _offset
            shape.ShapeFormat.Top = Convert.ToInt32(_container.Y) + _offset
            shape.ShapeFormat.LockAspectRatio = True
            If shape.ShapeFormat.Width > _container.Width Then
                shape.ShapeFormat.Width = _container.Width
            End If
            ' Runs after the width step, so for a 100x50 container a 200x80 shape becomes 100x40
            ' and needs no height change.
            If shape.ShapeFormat.Height > _container.Height Then
                shape.ShapeFormat.Height = _container.Height
            End If
        End Sub
    End Class
End Namespace
