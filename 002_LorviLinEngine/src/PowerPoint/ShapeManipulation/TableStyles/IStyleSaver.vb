' Writes an IShapeStyle to a file at a full path that the caller supplies.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting

Namespace PowerPoint.ShapeManipulation.TableStyles
Public Interface IStyleSaver
    Sub SaveTo(shapeStyle As IShapeStyle, fileFullPath As String)
End Interface
End Namespace
