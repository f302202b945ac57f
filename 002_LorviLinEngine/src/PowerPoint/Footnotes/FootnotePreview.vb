' Renders a footnote shape as a PNG preview. GetFootnotePreview works on a duplicate of the given
' shape, fills it with the two preview strings and renders it with a transparent background. It
' returns the PNG as Base64 inside a serialized FootnotePreviewInfo. TryBuildPreviewOn inserts a
' temporary footnote shape, calls GetFootnotePreview and decodes the JSON back into raw bytes.
Imports System.Convert
Imports System.Drawing.Imaging
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.ThumbnailCreation

Namespace PowerPoint.Footnotes
    Public Module FootnotePreview
        Private Const MinWidthPreviewShape As Integer = 30

        Private Const MaxWidthPreviewShape As Integer = 500

        Public Function GetFootnotePreview(shape As Shape, options As FootnoteOptions.FootnoteShapeOptions) As String
            Dim duplicatedShape = shape.Duplicate(1)
            ' The width is clamped to 30..500 points: 800 becomes 500, 10 becomes 30, and 200
            ' stays 200.
            duplicatedShape.Width = Math.Max(Math.Min(duplicatedShape.Width, MaxWidthPreviewShape), MinWidthPreviewShape)
            ' When Multiline is set, a line feed puts the two preview strings on separate lines.
            duplicatedShape.SetText($"{Messages.Instance.Footnote.Tab.FirstFootnotePreview} {If(options.Multiline, vbLf, "")}{Messages.Instance.Footnote.Tab.SecondFootnotePreview}")
            AddBorderIfShapeIsTransparentOrWhite(duplicatedShape)

            Dim arrayPng As Byte()

            ' The image is produced through the action that copies the duplicate, and the
            ' duplicate is then deleted from the slide.
            Using imgPng = ImageCreator.CreateImage(Sub() duplicatedShape.Copy(), BackgroundMode.Transparent)
                arrayPng = imgPng.GetBytes(ImageFormat.Png)
            End Using

            duplicatedShape.Delete()

            Dim info As New FootnoteData.FootnotePreviewInfo With {
                .Data = ToBase64String(arrayPng)
            }

            Return JsonConvert.SerializeObject(info)
        End Function

        Private Function TryBuildPreviewOn(presentation As Presentation, slide As Slide) As Byte()
            Dim shapeToDelete As Shape = Nothing
            Try
                Dim options As New FootnoteOptions.FootnoteShapeOptions(FootnoteOptions.GetFootnoteOptions(presentation))
                shapeToDelete = FootnoteModule.InsertFootnoteShape(slide)

                Dim footnoteData = GetFootnotePreview(shapeToDelete, options)
                Dim footnotePreviewInfo = JsonConvert.DeserializeObject(Of Footnotes.FootnoteData.FootnotePreviewInfo)(footnoteData)

                Return FromBase64String(footnotePreviewInfo.Data)
            Finally
                If shapeToDelete IsNot Nothing Then
                    shapeToDelete.Delete()
                End If
            End Try
        End Function

        Public Function TryBuildPreviewOnFirstSlide(presentation As Presentation) As Byte()
            ' Slides are 1-based, so this needs at least one slide.
            Dim firstSlide = presentation.Slides(1)

            Return TryBuildPreviewOn(presentation, firstSlide)
        End Function

        Private Sub AddBorderIfShapeIsTransparentOrWhite(duplicatedShape As Shape)
            Dim white = ColorConverter.HexaToColorOle("#FFFFFF")
            ' A round-dot border of weight 2 is added only when both fill colours are white and
            ' the shape has no visible border.
            Dim isShapeWhite As Boolean = duplicatedShape.Fill.ForeColor.RGB = white AndAlso duplicatedShape.Fill.BackColor.RGB = white
            Dim isShapeTransparent As Boolean? = Not duplicatedShape.HasVisibleBorder()

            If isShapeWhite AndAlso isShapeTransparent Then
                duplicatedShape.Line.DashStyle = MsoLineDashStyle.msoLineRoundDot
                duplicatedShape.Line.Visible = MsoTriState.msoTrue
                duplicatedShape.Line.Weight = 2
            End If
        End Sub
    End Module
End Namespace
