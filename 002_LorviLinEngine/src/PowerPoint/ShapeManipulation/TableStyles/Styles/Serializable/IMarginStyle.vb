' Holds the margin part of a table style, applied to an interop TextFrame.
Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Public Interface IMarginStyle
    Sub ApplyTo(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame)

End Interface
End Namespace
