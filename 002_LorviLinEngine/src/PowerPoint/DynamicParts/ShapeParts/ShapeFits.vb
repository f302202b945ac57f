' Which dimension a shape part fits: width, height or both.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.DynamicParts.ShapeParts
    <Serializable>
    <SerializedInAttribute("ShapePartBuilder")>
    Public Enum ShapeFits
        Width
        Height
        Both
    End Enum
End Namespace
