' Reads an interop FillFormat into an IFillStyle; it mirrors IFillStyle.ApplyTo, which also takes
' a FillFormat.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IFillStyleCreator
    Function CreateFrom(fillFormat As Microsoft.Office.Interop.PowerPoint.FillFormat) As IFillStyle
End Interface
End Namespace
