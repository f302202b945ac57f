Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Imaging
Imports LorviLin.Common.Helpers

Namespace Tools.Extensions

    ''' <summary>A GDI+ picture shown in WPF.</summary>
    <HideModuleName>
    Public Module DrawingImageExtensions

        ''' <summary>A frozen copy, so worker threads may hand it to the UI thread.</summary>
        <Extension>
        Public Function ToWpfBitmap(image As Image) As BitmapImage
            Using stream As New MemoryStream()
                image.Save(stream, ImageFormat.Png)
                Return ImagesHelper.GetBitmap(stream.ToArray())
            End Using
        End Function
    End Module
End Namespace
