' Returns the source shapes that fall under a given ShapeType category.
Namespace PowerPoint.SlideConverter.Tools
    Public Interface IShapeSorter
    Function GetSourceShapesOfType(type As ShapeType) As IList(Of Microsoft.Office.Interop.PowerPoint.Shape)
End Interface
End Namespace
