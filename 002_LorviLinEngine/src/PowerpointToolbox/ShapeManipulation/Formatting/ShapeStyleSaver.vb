' Saves a style to a given path through the custom-shape serializer; the DirectCast accepts only
' ShapeStyle, so other IShapeStyle types throw InvalidCastException.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.CustomShapes

Namespace PowerpointToolbox.ShapeManipulation.Formatting

Public Class ShapeStyleSaver
    Implements Global.LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.IStyleSaver

    Public Sub SaveTo(shapeStyle As IShapeStyle, fileFullPath As String) Implements Global.LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.IStyleSaver.SaveTo
        CustomShapeSerializer.TryToSaveShapeStyleAsFile(DirectCast(shapeStyle, ShapeStyle), fileFullPath)
    End Sub

End Class

End Namespace
