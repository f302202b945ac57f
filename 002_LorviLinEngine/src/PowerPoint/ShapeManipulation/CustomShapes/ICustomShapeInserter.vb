' Inserts a custom shape built from an IShapeStyle; as a Sub, it returns no result to the caller.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting

Namespace PowerPoint.ShapeManipulation.CustomShapes
Public Interface ICustomShapeInserter
    Sub TryInsert(shapeStyle As IShapeStyle)
End Interface
End Namespace
