' Maps a source interop Shape to its corresponding Shape.
Namespace PowerPoint.SlideConverter.Tools
Public Interface IShapesMapper
    Function GetCorrespondingShape(sourceShape As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Shape

End Interface
End Namespace
