' Builds the thumbnail for a dynamic template. The source image is fitted to 180 by 120, an
' indicator icon from the engine's resources is drawn near its top-right corner, and the result is
' written as thumbnail.png in the destination folder. That is the name GetThumbnailSource prefers.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports System.Drawing
Imports System.IO

Namespace PowerPoint.Templates.DynamicTemplates.TemplateList
Public NotInheritable Class DynamicTemplateThumbnailWatermarker

    Private Sub New()
        'static
    End Sub

    Private Const IndicatorSize As Integer = 50
    Private Const IndicatorVMargin As Integer = 5
    Private Const IndicatorHMargin As Integer = 8
    Private Const Indicator As String = "pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/lightning.png"

    Public Shared Sub CreateWatermarkedThumbnail(thumbnailSource As Image, destinationFolder As String)
        Dim thumbnail As Image = GetResizedThumbnail(thumbnailSource)
        Watermark(thumbnail)

        Dim thumbnailFilePath As String = Path.Combine(destinationFolder, "thumbnail.png")
        thumbnail.Save(thumbnailFilePath)
    End Sub

    Private Shared Function GetResizedThumbnail(thumbnail As Image) As Image
        Return ImageResizer.FitImageToDimensions(thumbnail, 180, 120, Nothing)
    End Function

    Public Shared Sub Watermark(thumbnail As Image)
        Dim indicatorImage As Image = ImagesHelper.LoadImage(Indicator)

        Using graphic As Graphics = Graphics.FromImage(thumbnail)
            ' The left edge uses the loaded icon's own width, while the drawn box is always 50 by
            ' 50. For example, a 180-wide thumbnail and a 50-wide icon put it at x 122, y 5.
            graphic.DrawImage(indicatorImage, New Rectangle(thumbnail.Width - indicatorImage.Width - IndicatorHMargin, IndicatorVMargin, IndicatorSize, IndicatorSize))
        End Using
    End Sub

End Class
End Namespace
