' Describes a whole stored table style as four row styles, for the header, even, odd and last
' rows, plus a Thumbnail string. ApplyTo takes the table Shape.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
<SerializedIn("TableStyleFileLoader", Method.Json, "In PowerPoint Table Styles files")>
Public Interface ITableStyleDTO
    Sub ApplyTo(shape As Microsoft.Office.Interop.PowerPoint.Shape)

    Property HeaderRowStyle As IRowStyle

    Property StandardEvenRowStyle As IRowStyle

    Property StandardOddRowStyle As IRowStyle

    Property LastRowStyle As IRowStyle

    ''' <summary>
    ''' Typed as a String to match what ITableStyleThumbnailCreator.GetThumbnail returns.
    ''' </summary>
    Property Thumbnail As String
End Interface
End Namespace
