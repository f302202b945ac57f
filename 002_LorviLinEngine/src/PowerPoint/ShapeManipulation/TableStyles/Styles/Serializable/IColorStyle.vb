' Holds the color part of a serialized table style, which ApplyTo writes to an interop
' ColorFormat.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface IColorStyle
    Sub ApplyTo(color As Microsoft.Office.Interop.PowerPoint.ColorFormat)

End Interface
End Namespace
