' Holds a shape's saved Top and Left. These are written as JSON into the shapeInfo.json entry of a
' style archive and read back on load.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.CustomShapes
    <Serializable>
    <SerializedIn("ShapeStyleSerializer", Method.Json, "In PowerPoint Styles files")>
    Public Structure CustomShapeInfo

        Public Sub New(top As Single, left As Single)
            Me.Top = top
            Me.Left = left
        End Sub

        Public Property Top As Single

        Public Property Left As Single

    End Structure
End Namespace
