' Reads text frame margins into an IMarginStyle, whose ApplyTo also takes a TextFrame.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IMarginStyleCreator
    Function CreateFrom(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame) As IMarginStyle
End Interface
End Namespace
