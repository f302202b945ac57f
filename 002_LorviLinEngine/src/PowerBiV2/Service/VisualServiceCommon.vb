' Collects Power BI visuals from an Office document. A derived class supplies the candidate
' shapes, and the link tag stored on each shape is parsed with the injected parser. Each
' successful parse is paired with the shape's details: info, name, group index, thumbnail and
' crop. Failed and incompatible tags are only counted, so GetVisuals returns the usable list
' together with both tallies. Derived classes also handle updating and selecting visuals, and the
' shared helpers filter shapes and turn measured crop lengths into crop ratios of the uncropped
' picture.
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Report.Common
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape

Namespace PowerBiV2.Service
    Public MustInherit Class VisualServiceCommon
        Implements IVisualService
        ''' <summary>
        ''' Parser applied by GetVisuals to every shape's tag text.
        ''' </summary>
        Private ReadOnly _powerBiTagParser As IPowerBiTagParser

        Public MustOverride Function UpdateVisual(shapeInfo As ShapeInfo, bitmap As Drawing.Bitmap, tag As PowerBiTag) As PowerBiTagWithShapeInfos Implements IVisualService.UpdateVisual
        Public MustOverride Sub SelectVisual(shapeInfo As String) Implements IVisualService.SelectVisual

#Region "Getter of PowerBI Visuals from OfficeShape"
        Protected MustOverride Function GetPowerBiShapes() As IEnumerable(Of IShape)
#End Region

        Public Sub New(powerBiTagParser As IPowerBiTagParser)
            _powerBiTagParser = powerBiTagParser
        End Sub

        Public Function GetVisuals() As VisualExtractionResult Implements IVisualService.GetVisuals
            Dim incompatibleCount = 0
            Dim failureCount = 0

            Dim shapes = GetPowerBiShapes()
            Dim tagsToUpdate = New List(Of PowerBiTagWithShapeInfos)()
            For Each shape In shapes
                ' The tag text is read under the same key that IsPowerBiVisual checks.
                Dim stringTag = shape("LORVILIN_POWERBI_LINK")
                Dim parseResult = _powerBiTagParser.TryParseTag(stringTag)
                ' Item1 carries the status, and only Success provides a usable tag in Item2.
                Select Case parseResult.Item1
                    Case IPowerBiTagParser.Status.Failed
                        failureCount += 1
                    Case IPowerBiTagParser.Status.Incompatible
                        incompatibleCount += 1
                    Case IPowerBiTagParser.Status.Success
                        ' Passing False keeps the crop stored in the tag instead of measuring it
                        ' from the shape.
                        tagsToUpdate.Add(CombineTagAndShapeInfo(parseResult.Item2, shape, False))
                End Select
            Next

            Return New VisualExtractionResult(tagsToUpdate, incompatibleCount, failureCount)
        End Function

        Protected Shared Function CombineTagAndShapeInfo(tag As PowerBiTag, shape As IShape, updateCropDimensions As Boolean) As PowerBiTagWithShapeInfos
            Dim originalCropDimensions = tag.VisualConfiguration.Crop
            ' When updateCropDimensions is set, the shape works out the crop starting from the
            ' tag's stored crop. Otherwise the stored crop passes through unchanged.
            Dim extractionCropDimensions = If(updateCropDimensions, shape.GetCropDimensions(originalCropDimensions), originalCropDimensions)

            Return New PowerBiTagWithShapeInfos(tag, shape.ShapeInfo, shape.ShapeName, shape.GroupIndex, shape.CreateThumbnail(), extractionCropDimensions)
        End Function

        Protected Shared Function IsPowerBiVisual(item As IShape) As Boolean
            Return item("LORVILIN_POWERBI_LINK") IsNot Nothing
        End Function

        Protected Shared Function IsVisible(item As IShape) As Boolean
            Return item.Visible
        End Function

        ''' <summary>
        ''' Get Crop an image
        ''' </summary>
        ''' <param name="currentCropLength">actual length in the view applied</param>
        ''' <param name="currentPictureLength">current picture length in view</param>
        ''' <param name="oldCropRatio">Previous crop application length in ratio(from 0 to 1)</param>
        ''' <returns>The new crop ratio</returns>
        Public Shared Function GetNewCropRatio(currentCropLength As (Single, Single), currentPictureLength As Single, oldCropRatio As (Single, Single)?) As (Single, Single)
            ' Both crops together must leave some picture. For example, crops of 30 and 70 on a
            ' length of 100 throw.
            If currentCropLength.Item1 + currentCropLength.Item2 >= currentPictureLength Then
                Throw New Exception("New crop dimensions are over the size of the current picture length")
            End If

            Dim ratioOfCropSides = 0F
            If oldCropRatio.HasValue Then ratioOfCropSides = oldCropRatio.Value.Item1 + oldCropRatio.Value.Item2
            ' For example, old ratios of (0.1, 0.1) mean the shown picture is 80% of the original,
            ' so a current length of 80 gives an uncropped length of 100.
            Dim uncroppedPictureLength = currentPictureLength / (1 - ratioOfCropSides)

            ' Negative crop lengths are clamped to 0, and new ratios are added to the old ones.
            ' Continuing the example, crops of (10, 0) give (0.1 + 0.1, 0.1 + 0) = (0.2, 0.1).
            ' With no old ratio, each ratio is just the crop length over the current picture
            ' length.
            Return (If(oldCropRatio.HasValue, oldCropRatio.Value.Item1, 0) + Math.Max(0, currentCropLength.Item1) / uncroppedPictureLength,
                If(oldCropRatio.HasValue, oldCropRatio.Value.Item2, 0) + Math.Max(0, currentCropLength.Item2) / uncroppedPictureLength)
        End Function
    End Class
End Namespace
