' Reads an interop Font into a concrete FontStyle, while IFontStyle.ApplyTo takes the same Font
' type.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IFontStyleCreator
    Function CreateFrom(font As Microsoft.Office.Interop.PowerPoint.Font) As FontStyle
End Interface
End Namespace
