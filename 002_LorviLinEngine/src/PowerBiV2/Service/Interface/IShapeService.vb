' Inserts a scaled bitmap, replaces a shape's bitmap, or finds a shape, locating shapes by typed
' shape info or by raw JSON; every method returns the wrapped shape.
Imports Newtonsoft.Json.Linq
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape

Namespace PowerBiV2.Service.Interface
    Public Interface IShapeService
        Function InsertScaledBitmap(targetInfo As Object, bitmap As Drawing.Bitmap, scale As Double) As IShape
        Function ReplaceBitmap(shapeInfo As ShapeInfo, bitmap As Drawing.Bitmap) As IShape
        Function GetShape(shapeInfo As ShapeInfo) As IShape
        Function GetShape(shapeInfo As Newtonsoft.Json.Linq.JObject) As IShape
    End Interface
End Namespace
