' Exchanges the text of the first two shapes in a range, leaving their positions and sizes alone.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ShapeManipulation.ShapeSwapper

Public Class TextShapeSwapper

    Private ReadOnly _shapeRangeToSwap As Microsoft.Office.Interop.PowerPoint.ShapeRange

    Public Sub New(shapeRangeToSwap As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        _shapeRangeToSwap = shapeRangeToSwap
    End Sub

    Public Sub Swap()
        Dim shape1 = _shapeRangeToSwap.Item(1)
        Dim shape2 = _shapeRangeToSwap.Item(2)

        ' Both texts are read before either is written, so the second write does not copy back the
        ' text just set.
        Dim text1 = shape1.Text()
        Dim text2 = shape2.Text()

        shape1.SetText(text2)
        shape2.SetText(text1)
    End Sub

End Class

End Namespace
