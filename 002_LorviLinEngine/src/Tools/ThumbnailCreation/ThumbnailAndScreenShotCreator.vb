Imports System.IO
Imports System.Drawing.Imaging

Namespace Tools.ThumbnailCreation

''' <summary>
''' Pictures of Office content for thumbnails and screenshots: the content is copied as a picture
''' through the clipboard (ImageCreator) or exported to a file, then sized (ImageResizer) and
''' returned as PNG bytes.
''' </summary>
Public Class ThumbnailAndScreenShotCreator

    Public Shared Function CreateThumbnail(shape As Microsoft.Office.Interop.PowerPoint.Shape, mode As SizingMode, width As Integer, Optional height As Integer? = Nothing) As Byte()
        Return CreateThumbnail(Sub() shape.Copy(), mode, width, height)
    End Function

    Public Shared Function CreateThumbnail(copyAction As Action, mode As SizingMode, width As Integer, Optional height As Integer? = Nothing) As Byte()
        Using image As Image = ImageCreator.CreateImage(copyAction, BackgroundMode.Transparent)
            Return ToPng(ImageResizer.ResizeImage(image, mode, width, height))
        End Using
    End Function

    ''' <summary>One picture a slide, exported by PowerPoint and brought down to maxWidth when wider.</summary>
    Public Shared Function CreateThumbnailsAndFitToMaxWidth(slides As List(Of Microsoft.Office.Interop.PowerPoint.Slide), maxWidth As Integer) As List(Of Byte())
        Return slides.Select(Function(slide) FromExportedFile(Sub(path) slide.Export(path, "PNG"), maxWidth)).ToList()
    End Function

    Public Shared Function CreateThumbnail(worksheet As Microsoft.Office.Interop.Excel.Worksheet, maxWidth As Integer) As Byte()
        Return FromCopiedPicture(Sub() worksheet.UsedRange.CopyPicture(Microsoft.Office.Interop.Excel.XlPictureAppearance.xlScreen, Microsoft.Office.Interop.Excel.XlCopyPictureFormat.xlBitmap), maxWidth)
    End Function

    Public Shared Function CreateThumbnail(chart As Microsoft.Office.Interop.Excel.Chart, maxWidth As Integer) As Byte()
        Return FromExportedFile(Sub(path) chart.Export(path, "PNG"), maxWidth)
    End Function

    Public Shared Function CreateThumbnail(document As Microsoft.Office.Interop.Word.Document, maxWidth As Integer) As Byte()
        Using image As Image = CreateThumbnailFromDocInLibv1(document)
            Return ToPng(ImageResizer.FitImageToMaxWidth(image, maxWidth))
        End Using
    End Function

    ''' <summary>
    ''' The selected text as a picture, at most maxWidth wide and at least minimumHeight high (a
    ''' one-line selection is padded, centred, to that height).
    ''' </summary>
    Public Shared Function CreateThumbnail(selection As Microsoft.Office.Interop.Word.Selection, maxWidth As Integer, minimumHeight As Integer) As Byte()
        Using image As Image = ImageCreator.CreateImage(Sub() selection.Range.CopyAsPicture(), BackgroundMode.DefaultBackground)
            Dim fitted As Image = ImageResizer.FitImageToMaxWidth(image, maxWidth)
            If fitted.Height >= minimumHeight Then Return ToPng(fitted)
            Return ToPng(ImageResizer.PadAndFitImageByWidth(fitted, fitted.Width, minimumHeight, fitted.Width, Color.White))
        End Using
    End Function

    ''' <summary>The document's text as a picture, as the first library showed Word templates.</summary>
    Public Shared Function CreateThumbnailFromDocInLibv1(document As Microsoft.Office.Interop.Word.Document) As Image
        Return ImageCreator.CreateImage(Sub() document.Content.CopyAsPicture(), BackgroundMode.DefaultBackground)
    End Function

    ''' <summary>A screenshot of the shape, width pixels wide, its height following the shape's ratio.</summary>
    Public Function CreateThumbnailWithFixedWidth(shape As Microsoft.Office.Interop.PowerPoint.Shape, width As Integer) As Byte()
        Using image As Image = ImageCreator.CreateImage(Sub() shape.Copy(), BackgroundMode.Transparent)
            Return ToPng(ImageResizer.FitImageToWidth(image, width))
        End Using
    End Function

    Private Shared Function FromCopiedPicture(copyAction As Action, maxWidth As Integer) As Byte()
        Using image As Image = ImageCreator.CreateImage(copyAction, BackgroundMode.DefaultBackground)
            Return ToPng(ImageResizer.FitImageToMaxWidth(image, maxWidth))
        End Using
    End Function

    Private Shared Function FromExportedFile(export As Action(Of String), maxWidth As Integer) As Byte()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Try
            export(file)
            Using image As Image = Image.FromStream(New MemoryStream(System.IO.File.ReadAllBytes(file)))
                Return ToPng(ImageResizer.FitImageToMaxWidth(image, maxWidth))
            End Using
        Finally
            If System.IO.File.Exists(file) Then System.IO.File.Delete(file)
        End Try
    End Function

    Private Shared Function ToPng(image As Image) As Byte()
        Using stream As New MemoryStream()
            image.Save(stream, ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

End Class

End Namespace
