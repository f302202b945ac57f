' Holds cell text alignment as a settable Office vertical anchor and a paragraph horizontal
' alignment, and ApplyTo takes the TextFrame to write to.
Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Public Interface IAlignmentStyle
    Sub ApplyTo(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame)

    Property VerticalAlignment As Microsoft.Office.Core.MsoVerticalAnchor
    Property HorizontalAlignment As Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment
End Interface
End Namespace
