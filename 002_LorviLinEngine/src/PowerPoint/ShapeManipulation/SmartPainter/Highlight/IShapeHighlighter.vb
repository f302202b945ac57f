' StartHighlighting takes the shape to highlight, while StopHighlighting takes no argument.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.SmartPainter.Highlight
Public Interface IShapeHighlighter
    Sub StartHighlighting(shape As Shape)
    Sub StopHighlighting()
End Interface
End Namespace
