' Renders thumbnails as byte arrays from PowerPoint shapes or slide lists, Excel worksheets or
' charts, Word documents or selections, or from a copy action.
Namespace LibraryV2.Publish.Thumbnail
    Public Interface IThumbnailCreator
        Function CreateThumbnail(shape As Microsoft.Office.Interop.PowerPoint.Shape) As Byte()
        Function CreateThumbnails(slides As List(Of Microsoft.Office.Interop.PowerPoint.Slide)) As List(Of Byte())

        Function CreateThumbnail(worksheet As Microsoft.Office.Interop.Excel.Worksheet) As Byte()
        Function CreateThumbnail(chart As Microsoft.Office.Interop.Excel.Chart) As Byte()

        Function CreateThumbnail(document As Microsoft.Office.Interop.Word.Document) As Byte()
        Function CreateThumbnail(selection As Microsoft.Office.Interop.Word.Selection) As Byte()

        Function CreateThumbnail(copyAction As Action) As Byte()
    End Interface
End Namespace
