' Produces thumbnail images as byte arrays for PowerPoint shapes and slides, Excel worksheets and
' charts, Word documents and selections, or content placed by a copy action. Each overload
' forwards to ThumbnailAndScreenShotCreator with one shared width limit. The class holds no other
' state, so its methods can be called in any order.
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Excel = Microsoft.Office.Interop.Excel
Imports Word=Microsoft.Office.Interop.Word
Namespace LibraryV2.Publish.Thumbnail
    Friend Class ThumbnailCreator
        Implements IThumbnailCreator

        ''' <summary>
        ''' Width cap passed to every overload, so all thumbnails share one maximum width and
        ''' changing it resizes them all at once.
        ''' </summary>
        Private Const MAX_THUMBNAIL_WIDTH As Integer = 558

        Public Function CreateThumbnail(shape As MsPowerPoint.Shape) As Byte() Implements IThumbnailCreator.CreateThumbnail
            ' Only shapes and copy actions pass the Bounded sizing mode; the other overloads pass
            ' no sizing mode.
            Return ThumbnailAndScreenShotCreator.CreateThumbnail(shape, SizingMode.Bounded, MAX_THUMBNAIL_WIDTH)
        End Function

        Public Function CreateThumbnails(slides As List(Of MsPowerPoint.Slide)) As List(Of Byte()) Implements IThumbnailCreator.CreateThumbnails
            ' Slides are handed over as a whole list in one call, not one by one.
            Return ThumbnailAndScreenShotCreator.CreateThumbnailsAndFitToMaxWidth(slides, MAX_THUMBNAIL_WIDTH)
        End Function

        Public Function CreateThumbnail(worksheet As MsExcel.Worksheet) As Byte() Implements IThumbnailCreator.CreateThumbnail
            Return ThumbnailAndScreenShotCreator.CreateThumbnail(worksheet, MAX_THUMBNAIL_WIDTH)
        End Function

        Public Function CreateThumbnail(chart As MsExcel.Chart) As Byte() Implements IThumbnailCreator.CreateThumbnail
            Return ThumbnailAndScreenShotCreator.CreateThumbnail(chart, MAX_THUMBNAIL_WIDTH)
        End Function

        Public Function CreateThumbnail(document As MsWord.Document) As Byte() Implements IThumbnailCreator.CreateThumbnail
            Return ThumbnailAndScreenShotCreator.CreateThumbnail(document, MAX_THUMBNAIL_WIDTH)
        End Function

        Public Function CreateThumbnail(selection As MsWord.Selection) As Byte() Implements IThumbnailCreator.CreateThumbnail
            ' Only the selection overload passes a further argument after the width.
            Return ThumbnailAndScreenShotCreator.CreateThumbnail(selection, MAX_THUMBNAIL_WIDTH, 33)
        End Function

        Public Function CreateThumbnail(copyAction As Action) As Byte() Implements IThumbnailCreator.CreateThumbnail
            Return ThumbnailAndScreenShotCreator.CreateThumbnail(copyAction, SizingMode.Bounded, MAX_THUMBNAIL_WIDTH)
        End Function

    End Class
End Namespace
