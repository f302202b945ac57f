' Lists the row kinds of a table style and is marked Serializable; HeaderRow is 0, StandardRow 1,
' LastStandardRow 2 and LastRow 3.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<System.Serializable>
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Enum TableRowType
    HeaderRow
    StandardRow
    LastStandardRow
    LastRow
End Enum
End Namespace
