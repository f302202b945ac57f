Imports Newtonsoft.Json.Linq

Namespace PowerBiV2.Model
    ''' <summary>
    ''' A PowerPoint shape, found again by its slide id and shape id.
    ''' </summary>
    Public Class PowerPointShapeInfo
        Inherits ShapeInfo

        Public Property SlideId As Integer
        Public Property ShapeId As Integer

        Public Shared Function Cast(shapeInfo As JObject) As ShapeInfo
            Return shapeInfo.ToObject(Of PowerPointShapeInfo)()
        End Function
    End Class
End Namespace
