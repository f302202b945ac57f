' Holds the fill part of a table style as a read-only ColorStyle and Transparency, with ApplyTo
' taking the interop FillFormat.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface IFillStyle
    Sub ApplyTo(fillFormat As Microsoft.Office.Interop.PowerPoint.FillFormat)

    ReadOnly Property ColorStyle As IColorStyle
    ReadOnly Property Transparency As Single
End Interface
End Namespace
