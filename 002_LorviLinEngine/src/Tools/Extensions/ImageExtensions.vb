Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Imaging

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for <see cref="Image"/>: its bytes in a given format, and its WPF form.
    ''' </summary>
    Public Module ImageExtensions

        <Extension>
        Public Function GetBytes(image As Image, format As ImageFormat) As Byte()
            Using stream As New MemoryStream()
                image.Save(stream, format)
                Return stream.ToArray()
            End Using
        End Function

        ''' <summary>A frozen WPF bitmap of the image, so that any thread may show it.</summary>
        <Extension>
        Public Function ToWpfBitmap(image As Image) As BitmapImage
            Dim bitmap As New BitmapImage()
            Using stream As New MemoryStream(image.GetBytes(ImageFormat.Png))
                bitmap.BeginInit()
                bitmap.CacheOption = BitmapCacheOption.OnLoad
                bitmap.StreamSource = stream
                bitmap.EndInit()
            End Using
            bitmap.Freeze()
            Return bitmap
        End Function

    End Module
End Namespace
