' Builds a thumbnail from a shape and a TableStyleDTO and returns it as a String, the same type as
' ITableStyleDTO.Thumbnail.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
Public Interface ITableStyleThumbnailCreator
    Function GetThumbnail(shape As Microsoft.Office.Interop.PowerPoint.Shape, tableStyleDTO As TableStyleDTO) As String
End Interface
End Namespace
