' Extends a visual tag with shape details: the shape info as a JSON object, the shape name, a
' group index and a thumbnail. The public constructor builds these on a copied and re-cropped tag.
Imports Newtonsoft.Json.Linq
Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model.Tag
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Both, "")>
    Public Class PowerBiTagWithShapeInfos
        Inherits PowerBiTag

        ''' <summary>
        ''' Lets derived types such as VisualUpdateParams start empty, with Version set by the base
        ''' constructors.
        ''' </summary>
        Protected Sub New()
        End Sub

        Public Sub New(visual As PowerBiTag, shapeInfo As ShapeInfo, shapeName As String, groupIndex As Integer, thumbnail As String, crop As CropDimensions)
            MyBase.New(visual, crop)
            ' Converted to a JObject at construction, so later changes to the shapeInfo argument
            ' are not reflected here.
            Me.ShapeInfo = JObject.FromObject(shapeInfo)
            Me.ShapeName = shapeName
            Me.GroupIndex = groupIndex
            Me.Thumbnail = thumbnail
        End Sub

        Public Property ShapeInfo As JObject
        Public Property ShapeName As String
        Public Property GroupIndex As Integer
        Public Property Thumbnail As String
    End Class
End Namespace
