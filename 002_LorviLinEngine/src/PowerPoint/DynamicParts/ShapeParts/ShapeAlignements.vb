' Alignments of a shape part, serialized by the shape part builder.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.DynamicParts.ShapeParts
    <Serializable>
    <SerializedInAttribute("ShapePartBuilder")>
    Public Enum ShapeAlignements
        TopLeft
        Center
        BottomLeft
    End Enum
End Namespace
