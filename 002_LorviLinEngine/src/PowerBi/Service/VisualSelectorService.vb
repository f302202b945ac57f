' Reads the Power BI link tag stored on a PowerPoint shape and parses its JSON into visual data,
' upgrading older format versions to the current one. It then adds the shape's id, the slide id
' and index, and a PNG thumbnail of the shape as a data URI. The slide given to the constructor
' supplies the group fields, so shapes passed in should sit on that slide. Results are wrapped in
' MaybeVisual, which separates successful parses from parsing errors and from data written by a
' newer major version.
Imports System.Linq
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerBi.Model
Imports Office = Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json

Namespace PowerBi.Service
    Friend Class VisualSelectorService
        Private ReadOnly _slide As Office.Slide
        Private ReadOnly _shapeTagService As IShapeTagService

        Public Sub New(slide As Office.Slide)
            _slide = slide
            _shapeTagService = New ShapeTagService()
        End Sub

        Public Function GetVisualFromShape(shape As Office.Shape) As MaybeVisual(Of InsertedVisualWithThumbnail)
            ' Only the first tag entry is used, with its second item holding the JSON. A shape
            ' without a tag yields the default MaybeVisual value.
            Return _shapeTagService.GetPowerBiLinkTag(shape).
                    Select(Function(kvp) GetVisualWithThumbnail(shape, kvp.Item2)).
                    FirstOrDefault()
        End Function

        Private Function GetVisualWithThumbnail(shape As Office.Shape, tags As String) As MaybeVisual(Of InsertedVisualWithThumbnail)
            ' Any exception here becomes a logged parsing error rather than propagating. This
            ' covers bad JSON, unparsable version strings, the invalid-minor-version throw and a
            ' failing image export.
            Try
                Return TryParseVisual(tags).
                       Bind(Of InsertedVisualWithThumbnail)(
                           Function(data)
                               Return New InsertedVisualWithThumbnail(data) With {
                                    .ShapeId = shape.Id,
                                    .GroupId = _slide.SlideID,
                                    .GroupIndex = _slide.SlideIndex,
                                    .Thumbnail = GetDataUriFromPictureShape(shape)
                               }
                           End Function)
            Catch ex As Exception
                Log.Error("Compatibility error", ex)
                Return MaybeVisual(Of InsertedVisualWithThumbnail).ParsingError()
            End Try
        End Function

        Private Shared Function GetDataUriFromPictureShape(shape As Office.Shape) As String
            Dim tempOutputFile As New TemporaryFile("")
            ' The shape is exported to the temporary path as PNG and then read back as bytes for
            ' the data URI.
            shape.Export(tempOutputFile.Path, Office.PpShapeFormat.ppShapeFormatPNG, 0, 0, Office.PpExportMode.ppScaleXY)
            Dim imageBytes As Byte() = IO.File.ReadAllBytes(tempOutputFile.Path)
            ' The result has the form "data:<png mime type>;base64,<encoded bytes>".
            Return $"data:{MimeTypesHelper.GetMimeType(CommonExtensions.Png)};base64,{Convert.ToBase64String(imageBytes)}"
        End Function

        Private Shared Function TryParseVisual(tags As String) As MaybeVisual(Of VisualScreenshotData)
            Dim base = JsonConvert.DeserializeObject(Of VisualScreenshotDataBase)(tags)

            If base Is Nothing Then
                Return MaybeVisual(Of VisualScreenshotData).ParsingError()
            Else
                ' The supported version comes from a fresh model object. Only the major part is
                ' compared, so newer data is refused rather than misread.
                Dim currentVersion = New Version(New VisualScreenshotDataBase().CurrentVersion)
                Dim parsedVersion = New Version(base.Version)

                If parsedVersion.Major > currentVersion.Major Then
                    Return MaybeVisual(Of VisualScreenshotData).FromNextVersion()
                Else
                    ' Dispatch uses only the minor number. For example, "1.3" goes to
                    ' UpdateFrom1_2And1_3, while "1.7" (minor 7 ≥ 4) is deserialized as-is.
                    Select Case parsedVersion.Minor
                        Case 0
                            Return MaybeVisual(Of VisualScreenshotData).From(UpdateFrom1_0(tags))
                        Case 1
                            Return MaybeVisual(Of VisualScreenshotData).From(UpdateFrom1_1(tags))
                        Case 2, 3
                            Return MaybeVisual(Of VisualScreenshotData).From(UpdateFrom1_2And1_3(tags))
                        Case Is >= 4
                            Return MaybeVisual(Of VisualScreenshotData).From(ParseVisualData(tags))
                        Case Else
                            Throw New Exception("Invalid minor version")
                    End Select
                End If
            End If
        End Function

        Private Shared Function UpdateFrom1_0(tags As String) As VisualScreenshotData
            Dim data = JsonConvert.DeserializeObject(Of VisualScreenshotData)(tags)
            Dim vsdb = New VisualScreenshotDataBase()
            ' Version 1.0 data is rebuilt with the current version, type "visual" and the "CEF"
            ' value, and its configuration is copied via a JSON round trip.
            Dim vs = New VisualScreenshotData(vsdb.Version, "visual", TryParseVisualConfiguration(data.VisualConfiguration), data.VisualMetadata, "CEF")
            vs.VisualConfiguration.Locale = LanguageDetector.GetPowerBiLanguage()
            Return vs
        End Function

        Private Shared Function UpdateFrom1_1(tags As String) As VisualScreenshotData
            Dim data = JsonConvert.DeserializeObject(Of VisualScreenshotData)(tags)
            ' Version 1.1 data is stamped with the current version and type "visual". Every
            ' upgrade path also replaces the stored locale with the detected Power BI language.
            data.Version = data.CurrentVersion
            data.Type = "visual"
            data.VisualConfiguration.Locale = LanguageDetector.GetPowerBiLanguage()
            Return data
        End Function

        Private Shared Function UpdateFrom1_2And1_3(tags As String) As VisualScreenshotData
            Dim data = JsonConvert.DeserializeObject(Of VisualScreenshotData)(tags)
            data.Version = data.CurrentVersion
            data.VisualConfiguration.Locale = LanguageDetector.GetPowerBiLanguage()
            Return data
        End Function

        Private Shared Function ParseVisualData(tags As String) As VisualScreenshotData
            ' Deserializing as the derived type keeps any thumbnail and position fields present in
            ' the JSON on the returned object.
            Return JsonConvert.DeserializeObject(Of InsertedVisualWithThumbnail)(tags)
        End Function

        Private Shared Function TryParseVisualConfiguration(configuration As ConfigurationConstructor) As ConfigurationConstructor
            ' Serializing and then deserializing produces a separate copy, so the new object does
            ' not share its configuration with the parsed one.
            Return JsonConvert.DeserializeObject(Of ConfigurationConstructor)(JsonConvert.SerializeObject(configuration))
        End Function
    End Class
End Namespace
