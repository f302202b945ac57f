' Backs a gallery of fonts. Update reloads the font list from the style library. Count, ItemHeight
' and ItemWidth size the gallery. GetImage renders each entry as a preview picture and caches one
' image per font style. Update must run before images are requested, because indices refer to the
' current list.
Imports System.Drawing
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.OfficeAddin
Imports ColorConverter = LorviLin.Common.Style.Colors.ColorConverter
Imports FontStyle = LorviLin.Common.Style.FontStyle

Namespace ExcelToolbox.Formatting
    Public Class GalleryFonts
        Private Const GalleryItemHeight As Integer = 20
        Private Const GalleryItemWidth As Integer = 230

        ''' <summary>
        ''' Keyed by FontStyle, so equal styles share one picture. Update does not clear this cache,
        ''' so rendered previews persist across reloads.
        ''' </summary>
        Private ReadOnly _picturesFromFont As New Dictionary(Of FontStyle, stdole.IPictureDisp)
        Private ReadOnly _fonts As New List(Of FontStyle)

        Public ReadOnly Property ItemHeight As Integer = GalleryItemHeight
        Public ReadOnly Property ItemWidth As Integer = GalleryItemWidth

        Public Function Count() As Integer
            Return _fonts.Count
        End Function

        Public Sub Update()
            DirectCast(Engine.Excel, IEngine).InvokeWithEngine(
                Sub()
                    _fonts.Clear()
                    ' The list is cleared before refilling so that repeated updates do not
                    ' duplicate entries.
                    _fonts.AddRange(StyleLibrary.GetInstance(False).GetFonts.Select(Function(font) FontHelper.FontStyleFrom(font)))
                End Sub, Nothing, Nothing, "Update fonts gallery", Nothing)
        End Sub

        Public Function GetImage(index As Integer) As stdole.IPictureDisp
            Dim font = _fonts(index)
            If Not _picturesFromFont.ContainsKey(font) Then
                _picturesFromFont(font) = DrawFontPreview(font)
            End If

            Return _picturesFromFont(font)
        End Function

        Private Shared Function DrawFontPreview(font As FontStyle) As stdole.IPictureDisp
            Dim scaling = WpfScreen.Primary.GetScaling
            ' The bitmap is scaled by the primary screen's scaling factors, so 230 x 20 at a
            ' factor of 1.5 becomes 345 x 30 pixels.
            Using bmp = New Bitmap(CInt(GalleryItemWidth * scaling.Item1), CInt(GalleryItemHeight * scaling.Item2))
                Using g = Graphics.FromImage(bmp)
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

                    Dim drawingStyle = FontHelper.DrawingFontStyleFrom(font)
                    Dim fontToDraw = New Font(font.Name, 11, drawingStyle)

                    Dim fontColor = ColorConverter.ColorOleToColor(font.Color)
                    Dim backgroundColor = GetBackgroundColor(fontColor)
                    g.Clear(backgroundColor)
                    g.DrawString(font.GetShortFontDescription, fontToDraw, New SolidBrush(fontColor), 0, 0)
                End Using
                Return PictureConverter.ImageToPictureDisp(bmp)
            End Using
        End Function

        Public Shared Function GetBackgroundColor(color As Color) As Color
            Dim hsl As ColorHSL = ColorConverter.RgbToHsl(color)
            ' A font whose lightness is within 0.01 of 1, meaning near white, gets a light grey
            ' background so the text stays visible. All other fonts get white.
            If Math.Abs(hsl.L - 1) < 0.01 Then Return System.Drawing.Color.FromArgb(217, 217, 217)
            Return System.Drawing.Color.White
        End Function

    End Class
End Namespace
