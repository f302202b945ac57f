' Reads one interop table Cell into a concrete CellStyle, the type that IRowStyle's converters
' name for its cell styles.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface ICellStyleCreator
    Function CreateFrom(cell As Microsoft.Office.Interop.PowerPoint.Cell) As CellStyle
End Interface
End Namespace
