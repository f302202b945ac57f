' Describes the style of one table row: a relative height, outer border styles keyed by
' PpBorderType, and separate cell styles for ordinary and header cells. ApplyTo takes the interop
' Row together with horizontal border instructions.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface IRowStyle
    Sub ApplyTo(row As Microsoft.Office.Interop.PowerPoint.Row, horizontalBorderInstructions As IList(Of BorderInstruction))

    Property RelativeHeight As Single
    ''' <summary>
    ''' Json.NET cannot create interface-typed members when reading, so these attributes hand
    ''' JsonTypeConverter the concrete BorderStyle for each dictionary value and CellStyle for both
    ''' cell style members.
    ''' </summary>
    <JsonProperty(ItemConverterType:=GetType(JsonTypeConverter(Of BorderStyle)))>
    Property OuterBordersStyle As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)
    <JsonConverter(GetType(JsonTypeConverter(Of CellStyle)))>
    Property CellStyle As ICellStyle
    <JsonConverter(GetType(JsonTypeConverter(Of CellStyle)))>
    Property HeaderCellStyle As ICellStyle

End Interface
End Namespace
