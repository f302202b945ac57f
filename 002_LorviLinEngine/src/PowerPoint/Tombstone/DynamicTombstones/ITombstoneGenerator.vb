' Produces tombstone thumbnails as bytes, or shapes on a slide, from an IContentTemplate.
' WithTemplateAndSlide returns a generator tied to a template and an ITemporarySlide, while
' SetTemplate takes only a template. The DownloadPicturesType argument says whether pictures serve
' a thumbnail or a shape.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel

Namespace PowerPoint.Tombstone.DynamicTombstones
    Public Interface ITombstoneGenerator
        Function DownloadPicturesIfNeededAsync(dowloadPictureType As DownloadPicturesType) As Task

        Function TryGenerateThumbnail() As Byte()

        Function TryGenerateThumbnailAsync() As Task(Of Byte())

        Sub TryGenerateShape(slide As Slide, templateShape As Shape)

        Function WithTemplateAndSlide(tombstoneTemplate As IContentTemplate, temporarySlide As ITemporarySlide) As ITombstoneGenerator
        Sub SetTemplate(template As IContentTemplate)

        Function GetTemplateShapeData() As Byte()

        Function RequiresImagesToBeDownloadedSequentially() As Boolean

    End Interface
End Namespace
