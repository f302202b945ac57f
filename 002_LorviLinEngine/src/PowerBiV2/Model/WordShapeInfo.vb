Namespace PowerBiV2.Model
    ''' <summary>
    ''' A Word shape, found again by its anchor id.
    ''' </summary>
    Public Class WordShapeInfo
        Inherits ShapeInfo

        Public Property ShapeId As Integer
    End Class
End Namespace
