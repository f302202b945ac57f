' Metafile utilities for the clipboard code: creating an empty recordable metafile, reading the
' clipboard's format-14 handle as a Metafile, and rasterising a Metafile to a Bitmap. Rasterising
' is a byte round trip. The public ConvertToBitmap saves the metafile with GetEnhMetaFileBits into
' a MemoryStream, and the private overload reloads and draws it.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Tools.WindowsAPI.ClipboardAPI.EnhancedMetaFile
Friend Class Helper
    Private Shared Function ConvertToBitmap(source As Stream) As Bitmap
        If source Is Nothing Then Throw New ArgumentNullException("source")

        Using metafile = New Metafile(source)
            Dim header = metafile.GetMetafileHeader()

            ' Size is converted to inches by the header DPI, then to 100 per inch: 960 at 96 dpi
            ' gives 1000, and ties round to even, so 12.5 becomes 12.
            Dim width = Math.Round(CType(metafile.Width / header.DpiX * 100, Double), 0, MidpointRounding.ToEven)
            Dim height = Math.Round(CType(metafile.Height / header.DpiY * 100, Double), 0, MidpointRounding.ToEven)

            Dim bmp = New Bitmap(CType(width, Integer), CType(height, Integer))
            Using g = Graphics.FromImage(bmp)
                ' The white fill gives the bitmap an opaque background behind areas the metafile
                ' leaves undrawn.
                g.Clear(Color.White)
                g.DrawImage(metafile, 0, 0, bmp.Width, bmp.Height)
            End Using

            Return bmp
        End Using
    End Function

    Public Shared Function CreateMetafile(width As Integer, height As Integer, unit As MetafileFrameUnit) As Metafile
        Using ms = New MemoryStream()
            Using g = Graphics.FromHwndInternal(IntPtr.Zero)
                Dim hdc = g.GetHdc()
                Dim metafile = New Metafile(ms, hdc, New System.Drawing.RectangleF(0, 0, width, height), unit, EmfType.EmfPlusOnly)
                ' The device context is released right after the metafile is constructed, because
                ' a Graphics must not be drawn on while its HDC is held.
                g.ReleaseHdc()
                Return metafile
            End Using
        End Using
    End Function

    Public Shared Function GetMetafileHandleFromClipboard() As Metafile
        Using adapter = New ClipboardPinvokeApiAdapter()
            Dim ptr = adapter.GetClipboardData(14)
            ' Absent data is reported as Nothing rather than as an exception.
            If ptr = IntPtr.Zero Then Return Nothing
            Return New Metafile(ptr, True)
        End Using
    End Function

    Public Shared Function ConvertToBitmap(metafile As Metafile) As Bitmap
        Using ms = New MemoryStream()
            SaveMetafileToStream(ms, metafile)
            ' After the write the position sits at the end, and the loader reads from the current
            ' position, so it must be rewound.
            ms.Position = 0
            Return ConvertToBitmap(ms)
        End Using
    End Function

    Private Shared Sub SaveMetafileToStream(stream As Stream, metafile As Metafile)
        Dim h = metafile.GetHenhmetafile().ToInt32()
        ' Two-call pattern: a call with zero size and no buffer returns the needed byte count,
        ' then a second call fills a buffer of exactly that length.
        Dim nBufferSize = GetEnhMetaFileBits(h, 0, Nothing)

        Dim lpbBuffer = New Byte(nBufferSize - 1) {}
        If GetEnhMetaFileBits(h, nBufferSize, lpbBuffer) <= 0 Then
            Throw New Exception($"{NameOf(GetEnhMetaFileBits)} failed")
        End If

        stream.Write(lpbBuffer, 0, nBufferSize)
    End Sub

    <DllImport("gdi32", EntryPoint:="GetEnhMetaFileBits")>
    Public Shared Function GetEnhMetaFileBits(hemf As Integer, cbBuffer As Integer, lpbBuffer As Byte()) As Integer
    End Function
End Class
End Namespace
