' Holds the font part of a table style. ApplyTo and ApplyAndForceFontEmphasis both write to an
' interop Font, and WithFontSize returns an IFontStyle, so its result must be kept.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface IFontStyle
    Sub ApplyTo(font As Microsoft.Office.Interop.PowerPoint.Font)
    
    Sub ApplyAndForceFontEmphasis(font As Microsoft.Office.Interop.PowerPoint.Font)

    Function WithFontSize(newSize As Single) As IFontStyle

    Property Size As Single

End Interface
End Namespace
