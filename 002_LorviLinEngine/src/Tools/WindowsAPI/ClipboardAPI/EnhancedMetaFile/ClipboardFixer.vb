' Rewrites the clipboard's format-14 picture so it renders at a corrected scale.
' TryFixClipboardData wraps the stored handle as a Metafile and creates a blank metafile of the
' same numeric size with Helper.CreateMetafile. It then replays the source into it under a scale
' from GetCorrectionFactors and puts the new handle back under the same format. Any failure on the
' way, including the DPI guard, is logged and returned as False instead of thrown.
Imports System.Drawing.Imaging
Imports LorviLin.Common.Logging

Namespace Tools.WindowsAPI.ClipboardAPI.EnhancedMetaFile
Public Class ClipboardFixer
    Public Shared Function TryFixClipboardData() As Boolean
        Try
            Log.Debug($"{NameOf(ClipboardFixer)}.{NameOf(TryFixClipboardData)}: starting.")

            Using clipboardAdapter = New ClipboardPinvokeApiAdapter()

                ' Both conditions share one guard, so a clipboard that could not be opened and one
                ' without format 14 give the same exception and, through the Catch, a False
                ' result.
                If Not clipboardAdapter.IsOpen OrElse Not clipboardAdapter.IsClipboardFormatAvailable(14) Then
                    Throw New Exception("Clipboard inaccessible, exiting.")
                End If

                Dim datPtr = clipboardAdapter.GetClipboardData(14)

                If datPtr.Equals(IntPtr.Zero) Then
                    Throw New Exception("Couldn't retrieve data in clipboard or no data, exiting.")
                End If

                Using clipboardEmf = New Metafile(datPtr, True)
                    ' The new frame takes the source's pixel width and height as millimetres, and
                    ' the drawing below uses the same numbers in a millimetre page unit, so only
                    ' the correction factors change the replayed size.
                    Using emfToScale = Helper.CreateMetafile(clipboardEmf.Width, clipboardEmf.Height, MetafileFrameUnit.Millimeter)
                        Dim corrections = GetCorrectionFactors(clipboardEmf, emfToScale)

                        Using g = Graphics.FromImage(emfToScale)
                            g.PageUnit = GraphicsUnit.Millimeter

                            g.ScaleTransform(corrections.Item1, corrections.Item2)

                            g.DrawImage(clipboardEmf, 0, 0, clipboardEmf.Width, clipboardEmf.Height)
                        End Using

                        ' The clipboard is emptied only after the replay finished, just before the
                        ' new handle is stored.
                        clipboardAdapter.EmptyClipboard()

                        clipboardAdapter.SetClipboardData(14, emfToScale.GetHenhmetafile())
                    End Using
                End Using
            End Using

            Log.Debug($"{NameOf(ClipboardFixer)}.{NameOf(TryFixClipboardData)}: exit with success")

            Return True
        Catch ex As Exception
            Log.Error($"{NameOf(ClipboardFixer)}.{NameOf(TryFixClipboardData)} failed", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Multiplies two ratios per axis: source DPI over the DPI of a Graphics for window handle
    ''' zero, and source DPI over the new metafile's DPI. For example, a 144 dpi source, a 96 dpi
    ''' reference and a 96 dpi new metafile give 1.5 × 1.5 = 2.25.
    ''' </summary>
    Private Shared Function GetCorrectionFactors(clipboardEmf As Metafile, emfToScale As Metafile) As (Single, Single)
        Dim clipboardEmfHeader = clipboardEmf.GetMetafileHeader()
        Dim emfToScaleHeader = emfToScale.GetMetafileHeader()

        Using g = Graphics.FromHwndInternal(IntPtr.Zero)
            Dim clipboardDpiRatioX = clipboardEmfHeader.DpiX / g.DpiX
            Dim clipboardDpiRatioY = clipboardEmfHeader.DpiY / g.DpiY

            Dim targetDpiRatioX = clipboardEmfHeader.DpiX / emfToScaleHeader.DpiX
            Dim targetDpiRatioY = clipboardEmfHeader.DpiY / emfToScaleHeader.DpiY

            Dim correctionFactorX = clipboardDpiRatioX * targetDpiRatioX
            Dim correctionFactorY = clipboardDpiRatioY * targetDpiRatioY

            Log.Debug($"{NameOf(ClipboardFixer)}.{NameOf(GetCorrectionFactors)}: off-screen DPI is x={g.DpiX}, y={g.DpiY}")
            Log.Debug($"{NameOf(ClipboardFixer)}.{NameOf(GetCorrectionFactors)}: the DPI of the broken image is x={clipboardEmfHeader.DpiX}, y={clipboardEmfHeader.DpiY}")
            Log.Debug($"{NameOf(ClipboardFixer)}.{NameOf(GetCorrectionFactors)}: the DPI of the image to be fixed is x={emfToScaleHeader.DpiX}, y={emfToScaleHeader.DpiY}")
            Log.Debug($"{NameOf(ClipboardFixer)}.{NameOf(GetCorrectionFactors)}: correction factors are x={correctionFactorX}, y={correctionFactorY}")

            ' The check runs after logging, so rejected factors still appear in the debug log; a
            ' 96 dpi source against a 120 dpi new metafile gives 0.8 and throws.
            If targetDpiRatioX < 1 OrElse targetDpiRatioY < 1 Then
                Throw New Exception("No fix possible when original image is already cropped.")
            End If

            Return (correctionFactorX, correctionFactorY)
        End Using
    End Function
End Class
End Namespace
