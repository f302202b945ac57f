' Serializable record of one recolor rule. It holds the element kind to change, the color to match
' (Nothing means any other color), and the replacement color (Nothing means leave unchanged).
Imports LorviLin.Common.Attributes

Namespace ImportExcel.Recolor
<Serializable, SerializedIn("EffectiveSettings", Method.Json)>
Public Structure RecolorAction

    Public Sub New(sourceColor? As RGBColor, destColor? As RGBColor, elementType As ElementType)
        Me.SourceColor = sourceColor
        Me.DestColor = destColor
        Me.ElementType = elementType
    End Sub

    Public Property SourceColor As RGBColor?
    Public Property DestColor As RGBColor?
    Public Property ElementType As ElementType
End Structure
End Namespace
