' Swaps the top-left corners of the first two shapes, using a three-step XOR exchange on Top and
' then on Left.
Namespace PowerPoint.ShapeManipulation.ShapeSwapper

Public Class TopLeftCornerPositionShapeSwapper

    Private ReadOnly _shapeRangeToSwap As Microsoft.Office.Interop.PowerPoint.ShapeRange

    Public Sub New(shapeRangeToSwap As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        _shapeRangeToSwap = shapeRangeToSwap
    End Sub

    Public Sub Swap()
        Dim shape1 = _shapeRangeToSwap.Item(1)
        Dim shape2 = _shapeRangeToSwap.Item(2)

        ' CLng turns each point value into a whole number before the XOR. Example: Tops 10 and 30
        ' give 10 Xor 30 = 20, then 20 Xor 30 = 10 for shape2, then 20 Xor 10 = 30 for shape1.
        shape1.Top = CLng(shape1.Top) Xor CLng(shape2.Top)
        shape2.Top = CLng(shape1.Top) Xor CLng(shape2.Top)
        shape1.Top = CLng(shape1.Top) Xor CLng(shape2.Top)

        shape1.Left = CLng(shape1.Left) Xor CLng(shape2.Left)
        shape2.Left = CLng(shape1.Left) Xor CLng(shape2.Left)
        shape1.Left = CLng(shape1.Left) Xor CLng(shape2.Left)

    End Sub

End Class

End Namespace
