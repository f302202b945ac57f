' Declares a delegate that turns a JSON object into shape info.
Imports Newtonsoft.Json.Linq
Imports LorviLin.Engine.PowerBiV2.Model

Namespace PowerBiV2.Helpers
    Public Delegate Function AsShapeInfo(shapeInfo As JObject) As ShapeInfo
End Namespace
