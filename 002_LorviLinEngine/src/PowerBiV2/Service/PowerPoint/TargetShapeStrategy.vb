' Positions a picture at a stored point plus the cascade offset and locks its aspect ratio,
' leaving its size unchanged. The point's coordinates are rounded with CInt before the offset is
' added. For example, origin (100.6, 40) with offset 30 gives Left 131 and Top 70.
Imports System.Drawing
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports Shape = Microsoft.Office.Interop.PowerPoint.Shape

Namespace PowerBiV2.Service.PowerPoint
    Public Class TargetShapeStrategy
        Implements IPositionStrategy

        Private ReadOnly _origin As PointF
        Private ReadOnly _offset As Integer

        Public Sub New(ByVal origin As PointF, offset As Integer)
            _origin = origin
            _offset = offset
        End Sub

        Public Sub Apply(shape As IShape) Implements IPositionStrategy.Apply
            shape.ShapeFormat.Left = CInt(_origin.X) + _offset
            shape.ShapeFormat.Top = CInt(_origin.Y) + _offset
            shape.ShapeFormat.LockAspectRatio = True
        End Sub
    End Class
End Namespace
