' Reads the alignment of an interop TextFrame into an IAlignmentStyle; it is the reverse of
' IAlignmentStyle.ApplyTo, which takes the same TextFrame type.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IAlignmentStyleCreator
    Function CreateFrom(textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame) As IAlignmentStyle
End Interface
End Namespace
