' Reads an interop ColorFormat into an IColorStyle; it mirrors IColorStyle.ApplyTo, which also
' takes a ColorFormat.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IColorStyleCreator
    Function CreateFrom(colorFormat As Microsoft.Office.Interop.PowerPoint.ColorFormat) As IColorStyle
End Interface
End Namespace
