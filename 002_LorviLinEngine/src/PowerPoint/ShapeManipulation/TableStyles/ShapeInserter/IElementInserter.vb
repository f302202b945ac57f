' Tries to insert a sample element and returns the inserted interop Shape.
Namespace PowerPoint.ShapeManipulation.TableStyles.ShapeInserter
Public Interface IElementInserter
    Function TryInsertSampleElement() As Microsoft.Office.Interop.PowerPoint.Shape
End Interface
End Namespace
