' Persists shape styles: LoadAll reads the stored ones, SaveFrom writes one, and DeleteStyles
' takes a list and returns a list of styles.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting

Namespace PowerPoint.ShapeManipulation.ShapeStyles
Public Interface IShapeStyleFileHandler
    Function LoadAll() As IEnumerable(Of IShapeStyle)
    Sub SaveFrom(shapeStyle As IShapeStyle)
    Function DeleteStyles(stylesToDelete As List(Of IShapeStyle)) As List(Of IShapeStyle)
End Interface
End Namespace
