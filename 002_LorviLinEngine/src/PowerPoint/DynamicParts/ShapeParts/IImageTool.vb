' Reads the size of an image from its file path.
Namespace PowerPoint.DynamicParts.ShapeParts
    Public Interface IImageTool
        Function GetSize(imagePath As String) As Drawing.Size
    End Interface
End Namespace
