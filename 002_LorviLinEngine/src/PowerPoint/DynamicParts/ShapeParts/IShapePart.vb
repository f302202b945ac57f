' Shape part identified by a string id.
Namespace PowerPoint.DynamicParts.ShapeParts
    Public Interface IShapePart
        ReadOnly Property Id As String
    End Interface
End Namespace
