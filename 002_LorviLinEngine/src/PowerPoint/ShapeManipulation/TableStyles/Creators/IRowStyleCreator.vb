' Reads an interop table Row into a concrete RowStyle, the counterpart of IRowStyle.ApplyTo, which
' also takes a Row.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface IRowStyleCreator
    Function CreateFrom(row As Microsoft.Office.Interop.PowerPoint.Row) As RowStyle
End Interface
End Namespace
