' Exchanges the visual centres of the first two shapes in a range, so shapes of different sizes
' trade places around their midpoints.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.ShapeSwapper

Public Class CenterPositionShapeSwapper

    Private ReadOnly _shapeRangeToSwap As Microsoft.Office.Interop.PowerPoint.ShapeRange

    Public Sub New(shapeRangeToSwap As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        _shapeRangeToSwap = shapeRangeToSwap
    End Sub

    ''' <summary>
    ''' Needs at least two shapes in the range; any beyond the second are ignored.
    ''' </summary>
    Public Sub Swap()
        Dim shape1 = _shapeRangeToSwap.Item(1)
        Dim shape2 = _shapeRangeToSwap.Item(2)

        ' All four centre values are read before any shape moves, because moving shape2 first
        ' would otherwise change nothing that shape1 then reads.
        Dim y1 = shape1.VerticalMiddle()
        Dim x1 = shape1.HorizontalCenter()
        Dim y2 = shape2.VerticalMiddle()
        Dim x2 = shape2.HorizontalCenter()

        ' Example: shape1 centred at y 50 and shape2 20 high gives shape2.Top = 50 - 10 = 40.
        shape2.Top = y1 - shape2.Height / 2
        shape2.Left = x1 - shape2.Width / 2
        shape1.Top = y2 - shape1.Height / 2
        shape1.Left = x2 - shape1.Width / 2

    End Sub

End Class

End Namespace
