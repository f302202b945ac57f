' Extracts visuals, updates one visual from shape info, a bitmap and a tag and returns the tag
' with shape infos, and selects a visual named by a shape-info string.
Imports Newtonsoft.Json.Linq
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag

Namespace PowerBiV2.Service.Interface
    Public Interface IVisualService
        Function GetVisuals() As VisualExtractionResult
        Function UpdateVisual(shapeInfo As ShapeInfo, bitmap As System.Drawing.Bitmap, tag As PowerBiTag) As PowerBiTagWithShapeInfos
        Sub SelectVisual(shapeInfo As String)
    End Interface
End Namespace
