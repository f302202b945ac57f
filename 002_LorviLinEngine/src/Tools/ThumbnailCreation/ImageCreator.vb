' Produces an image by running a caller-supplied copy action and reading the result back from the
' clipboard. CreateImage and CreateImageAsync build the same closure, which copies and then reads
' the clipboard according to the background mode, and hand it to ClipboardWrapper. Transparent
' mode tries a PNG stream first and falls back to the bitmap path, which in turn falls back to a
' blank white image.
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Drawing
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports System.IO

Namespace Tools.ThumbnailCreation
Public Class ImageCreator

    Private Const PngDataFormat As String = "PNG"

    ''' <summary>
    ''' Size of the white placeholder returned when the clipboard holds no bitmap.
    ''' </summary>
    Private Const GalleryItemWidth As Int32 = 120
    Private Const GalleryItemHeight As Int32 = 100

    Public Shared Function CreateImage(copyAction As Action, mode As BackgroundMode) As Image
        Dim getClipboardImage As Func(Of Image) = GetCopyAsImageFunction(copyAction, mode)
        Return ClipboardWrapper.CopyPasteFunction(getClipboardImage)
    End Function

    Private Shared Function GetCopyAsImageFunction(copyAction As Action, mode As BackgroundMode) As Func(Of Image)
        ' The copy runs inside the closure so the clipboard is filled before it is read.
        Return Function()
                   copyAction()
                   Select Case mode
                       Case BackgroundMode.DefaultBackground
                           Return GetBitmapClipboardImage()
                       Case BackgroundMode.Transparent
                           Return GetClipboardImageWithTransparency()
                       Case Else
                           ' An unsupported mode throws only when the closure runs, not when it is
                           ' built.
                           Throw New NotImplementedException("Background mode is not supported")
                   End Select
               End Function
    End Function

    Private Shared Function GetBitmapClipboardImage() As Image
        Dim dataObject As IDataObject = Clipboard.GetDataObject

        Dim bitmapDataObject As Image = DirectCast(dataObject.GetData(DataFormats.Bitmap, True), Image)

        If bitmapDataObject Is Nothing Then
            Return BuildBlankBitmap()
        End If

        Return bitmapDataObject
    End Function

    Private Shared Function BuildBlankBitmap() As Image
        Dim blankImage = New Bitmap(GalleryItemWidth, GalleryItemHeight)
        Dim graphic = Graphics.FromImage(blankImage)
        graphic.Clear(Color.White)
        Return blankImage
    End Function

    Private Shared Function GetClipboardImageWithTransparency() As Image


        If Clipboard.ContainsData(PngDataFormat) Then

            Dim pngData As Object = Clipboard.GetData(PngDataFormat)

            ' Only a MemoryStream payload is decoded; any other PNG payload falls through to the
            ' bitmap path.
            Dim mstream As MemoryStream = TryCast(pngData, MemoryStream)

            If mstream IsNot Nothing Then
                Return Image.FromStream(mstream)
            End If

        End If

        Return GetBitmapClipboardImage()

    End Function

    Public Shared Async Function CreateImageAsync(copyAction As Action, mode As BackgroundMode) As Task(Of Image)
        Dim getClipboardImage As Func(Of Image) = GetCopyAsImageFunction(copyAction, mode)
        Return Await ClipboardWrapper.CopyPasteFunctionAsync(getClipboardImage)

    End Function

End Class
End Namespace
