' Describes the serializable style of one table cell: a font style plus one border style for each
' PpBorderType key. It is applied to an interop Cell together with border instructions from the
' caller. CopyAndUpdateFontStyle returns an ICellStyle, so callers keep the returned value.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface ICellStyle
    Sub ApplyTo(cell As Microsoft.Office.Interop.PowerPoint.Cell, borderInstructions As IList(Of BorderInstruction))

    Function CopyAndUpdateFontStyle(newFont As IFontStyle) As ICellStyle

    ''' <summary>
    ''' Keys are PpBorderType values, so each border side holds at most one IBorderStyle.
    ''' </summary>
    Property BordersStyle As Dictionary(Of Microsoft.Office.Interop.PowerPoint.PpBorderType, IBorderStyle)

    Property FontStyle As IFontStyle

End Interface
End Namespace
