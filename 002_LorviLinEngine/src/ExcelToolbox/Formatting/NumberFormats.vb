' Builds the bitmap previews and tooltips for a gallery of number formats taken from the style
' library. Update copies the library's formats into a local list, and GetGalleryImage,
' BuildTooltip and Count all work on that list by index, so Update has to run before them. Each
' preview is drawn once per format string, converted to an IPictureDisp and cached until the
' library raises ThemeChanged. Samples are formatted with a culture that follows Excel's own
' separators, in a font taken from the workbook theme, at a size scaled for the primary screen.
Option Explicit On
Option Strict On
Option Infer Off

Imports ExcelNumberFormat
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Imports LorviLin.Common.Logging
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Common.Resources
Imports LorviLin.Common.Style
Imports LorviLin.Common.Wpf
Namespace ExcelToolbox.Formatting
Public Class NumberFormats
    Public Const GalleryItemHeight As Integer = 22
    Public Const GalleryItemWidth As Integer = 204

    Private Const FontSize As Integer = 10
    Private Const Margin As Integer = 1
    ''' <summary>
    ''' This is half of GalleryItemWidth in unscaled units. Build multiplies it by the horizontal
    ''' scaling to find where the negative sample starts in the right half.
    ''' </summary>
    Private Const HorizontalCenter As Double = 204 / 2

    Private Const ColorsResourceDictionaryUri As String = "/Jalbera.LorviLin.Engine;component/Tools/LorvilinTheme/Colors.xaml"
    Private Const FontColorKey As String = "Ups_Text"

    ''' <summary>
    ''' Resolved once, when the class is first used, from the theme colour dictionary, so every
    ''' instance draws text in the same colour.
    ''' </summary>
    Private Shared ReadOnly FontBrush As Drawing.Brush = GetFontBrush()
    Private ReadOnly _fontFamilyName As String

    ''' <summary>
    ''' No wrapping plus ellipsis trimming keeps each formatted value on one line, cut with an
    ''' ellipsis at the edge of its rectangle.
    ''' </summary>
    Private Shared ReadOnly GraphicStringFormat As Drawing.StringFormat = New Drawing.StringFormat(Drawing.StringFormatFlags.NoWrap) With
        {
            .Alignment = Drawing.StringAlignment.Near,
            .Trimming = Drawing.StringTrimming.EllipsisCharacter
        }

    ''' <summary>
    ''' Keyed by format string, not by index. Two list entries with the same format share the
    ''' picture built for whichever was requested first, including that entry's sample value.
    ''' </summary>
    Private ReadOnly _picturesByFormatString As Dictionary(Of String, stdole.IPictureDisp) = New Dictionary(Of String, stdole.IPictureDisp)()
    Private ReadOnly _formats As List(Of RngNumFormat) = New List(Of RngNumFormat)()
    Private ReadOnly _excelCulture As Globalization.CultureInfo
    ''' <summary>
    ''' Item1 is the horizontal factor and Item2 the vertical one. Both are read once from the
    ''' primary screen.
    ''' </summary>
    Private _scaling As (Double, Double)
    Private ReadOnly _scaledGalleryItemWidth As Double
    Private ReadOnly _scaledGalleryItemHeight As Double
    Private WithEvents _styleLibrary As StyleLibrary

    Public Sub New(application As Application, currentThreadCulture As Globalization.CultureInfo)
        _excelCulture = GetExcelCulture(application, currentThreadCulture)
        _fontFamilyName = GetDefaultFontName(application)
        _scaling = WpfScreen.Primary.GetScaling()
        ' At a scaling of 1.5, for example, the 204 by 22 item becomes 306 by 33 pixels. These
        ' sizes and the font name are fixed for the life of the instance.
        _scaledGalleryItemWidth = GalleryItemWidth * _scaling.Item1
        _scaledGalleryItemHeight = GalleryItemHeight * _scaling.Item2
        _styleLibrary = StyleLibrary.GetInstance(True)
    End Sub

    ''' <summary>
    ''' Runs when the style library raises ThemeChanged. Emptying the cache makes the next
    ''' GetGalleryImage call redraw with the current theme.
    ''' </summary>
    Public Sub Clear() Handles _styleLibrary.ThemeChanged
        Engine.Excel.InvokeWithEngine(Sub() _picturesByFormatString.Clear())
    End Sub

    Public Function Count() As Integer
        Return _formats.Count
    End Function

    ''' <summary>
    ''' Replaces the list wholesale inside InvokeWithEngine. Indexes passed to GetGalleryImage and
    ''' BuildTooltip refer to this list, so an index outside it throws from the List indexer.
    ''' </summary>
    Public Sub Update()
        Engine.Excel.InvokeWithEngine (Sub()
                                           _formats.Clear()
                                           Dim formatsFromStyleLib As List(Of RngNumFormat) = StyleLibrary.GetInstance(False).GetNumFormats
                                           _formats.AddRange(formatsFromStyleLib)
                                       End Sub)
    End Sub

    Public Function GetGalleryImage(index As Integer) As stdole.IPictureDisp
        Dim item As RngNumFormat = _formats(index)

        If Not _picturesByFormatString.ContainsKey(item.CustomFormat) Then
            _picturesByFormatString(item.CustomFormat) = BuildPicture(item.CustomFormat, item.CustomValue)
        End If

        Return _picturesByFormatString(item.CustomFormat)
    End Function

    ''' <summary>
    ''' Any exception while reading the active workbook's Latin minor theme font, such as no
    ''' workbook being open, leaves name as Nothing, so "Segoe UI" is used.
    ''' </summary>
    Private Shared Function GetDefaultFontName(application As Application) As String
        ' The best way to identify the theme used by the workbook is to wrap everything in try catch. Setting the theme explicitely
        ' makes things way too complex for little advantage
        Dim name As String = Nothing
        Try
            name = application.ActiveWorkbook.Theme.ThemeFontScheme.MinorFont.Item(MsoFontLanguageIndex.msoThemeLatin).Name
        Catch
            ' No need to log anything here. If no theme is recognized we fallback to the default font
        End Try

        Return If(name, "Segoe UI")
    End Function

    Private Shared Function GetFontBrush() As Drawing.Brush
        Dim fontColor As System.Windows.Media.SolidColorBrush = ResourceHelper.GetResource(Of System.Windows.Media.SolidColorBrush)(ColorsResourceDictionaryUri, FontColorKey)
        Return Colors.BrushConverter.GetSolidBrush(fontColor)
    End Function

    ''' <summary>
    ''' With system separators on, the thread culture is used as is. Otherwise a freshly created
    ''' culture, which is writable, gets Excel's decimal and thousands separators. If no copy can be
    ''' made, the thread culture is used after all.
    ''' </summary>
    Private Shared Function GetExcelCulture(application As Application, currentThreadCulture As Globalization.CultureInfo) As Globalization.CultureInfo
        If application.UseSystemSeparators Then
            Return currentThreadCulture
        End If

        Dim cultureCopy As Globalization.CultureInfo = TryGetExcelCultureCopy(currentThreadCulture)
        If cultureCopy Is Nothing Then
            Return currentThreadCulture
        End If

        cultureCopy.NumberFormat.NumberDecimalSeparator = application.DecimalSeparator
        cultureCopy.NumberFormat.NumberGroupSeparator = application.ThousandsSeparator

        Return cultureCopy
    End Function

    ''' <summary>
    ''' Tries the LCID first, then the culture name, logging each failure. It returns Nothing only
    ''' when both attempts throw.
    ''' </summary>
    Private Shared Function TryGetExcelCultureCopy(currentThreadCulture As Globalization.CultureInfo) As Globalization.CultureInfo
        Try
            Return New Globalization.CultureInfo(currentThreadCulture.LCID)
        Catch ex As System.Globalization.CultureNotFoundException
            Log.[Error]($"NumberFormat: unsupported LCID ({currentThreadCulture.LCID})")
        Catch ex As Exception
            Log.[Error]("Error creating culture", ex)
        End Try

        Try
            Return New Globalization.CultureInfo(currentThreadCulture.Name)
        Catch ex As System.Globalization.CultureNotFoundException
            Log.[Error]($"NumberFormat: unsupported Name ({currentThreadCulture.Name})")
        Catch ex As Exception
            Log.[Error]("Error creating culture", ex)
        End Try

        Return Nothing
    End Function

    Private Function BuildPicture(format As String, value As String) As stdole.IPictureDisp
        Using bitmap As Drawing.Bitmap = New Drawing.Bitmap(CInt(_scaledGalleryItemWidth), CInt(_scaledGalleryItemHeight))
            Using graphics As Drawing.Graphics = Drawing.Graphics.FromImage(bitmap)
                Me.Build(graphics, New NumberFormat(format), value)
                Return PictureConverter.ImageToPictureDisp(bitmap)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An invalid format draws its raw format string across the full width. A date or time span
    ''' draws one sample. Any other format draws the number in the left half and its negation from
    ''' the scaled centre. For example, an unparsable sample gives 1234.567 on the left and
    ''' -1234.567 on the right.
    ''' </summary>
    Private Sub Build(graphic As Drawing.Graphics, format As NumberFormat, value As String)
        DrawWhiteBackground(graphic)

        graphic.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
        graphic.TextContrast = 0

        If Not format.IsValid Then
            AddText(graphic, format.FormatString, isHalfRectangle:=False)
        ElseIf format.IsDateTimeFormat Then
            AddPreview(graphic, format, GetDateFrom(value), False)
        ElseIf format.IsTimeSpanFormat Then
            AddPreview(graphic, format, GetTimeSpanFrom(value), False)
        Else
            Dim number As Double = GetNumberFrom(value)
            AddPreview(graphic, format, number, True)
            AddPreview(graphic, format, -number, True, CSng((HorizontalCenter * _scaling.Item1)))
        End If
    End Sub

    ''' <summary>
    ''' The fixed date is only a fallback sample, used when the stored value is missing or cannot be
    ''' parsed with the current culture.
    ''' </summary>
    Private Shared Function GetDateFrom(customValue As String) As DateTime
        Dim parsedDate As DateTime
        If Not DateTime.TryParse(customValue, parsedDate) Then
            parsedDate = New DateTime(1934, 12, 31)
        End If
        Return parsedDate
    End Function

    Private Shared Function GetTimeSpanFrom(customValue As String) As TimeSpan
        Dim parsedSpan As TimeSpan
        If Not TimeSpan.TryParse(customValue, parsedSpan) Then
            ' The fallback is 1 day, 2 hours, 25 minutes, 26 seconds and 61 milliseconds.
            parsedSpan = New TimeSpan(1, 2, 25, 26, 61)
        End If
        Return parsedSpan
    End Function

    Private Shared Function GetNumberFrom(customValue As String) As Double
        Dim number As Double
        ' Parsing uses the thread's current culture, not _excelCulture. Only the formatted output
        ' follows Excel's separators.
        If Not Double.TryParse(customValue, number) Then
            number = 1234.567
        End If
        Return number
    End Function

    Private Sub DrawWhiteBackground(graphic As Drawing.Graphics)
        graphic.FillRectangle(WhiteBrush, 0, 0, CInt(_scaledGalleryItemWidth), CInt(_scaledGalleryItemHeight))
    End Sub

    Private Shared ReadOnly WhiteBrush As Drawing.SolidBrush = New Drawing.SolidBrush(Drawing.Color.White)

    ''' <summary>
    ''' Being generic, this one path formats DateTime, TimeSpan and Double samples through
    ''' NumberFormat with Excel's culture.
    ''' </summary>
    Private Sub AddPreview(Of T)(graphics As Drawing.Graphics, format As NumberFormat, value As T, isHalfRectangle As Boolean, Optional horizontalOffset As Single = 0.0F)
        Dim text As String = format.Format(value, _excelCulture)
        AddText(graphics, text, isHalfRectangle, horizontalOffset)
    End Sub

    ''' <summary>
    ''' A new font is created and disposed on each call. The rectangle starts at Margin plus the
    ''' offset and spans half or all of the scaled width, so at scaling 1 the right half starts at x
    ''' = 103 and is 102 pixels wide.
    ''' </summary>
    Private Sub AddText(graphics As Drawing.Graphics, text As String, isHalfRectangle As Boolean, Optional horizontalOffset As Single = 0.0F)
        Using font As Drawing.Font = New Drawing.Font(_fontFamilyName, FontSize, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
            Dim renderingWidth As Double = If(isHalfRectangle, _scaledGalleryItemWidth / 2, _scaledGalleryItemWidth)

            Dim rectangle As Drawing.RectangleF = New Drawing.RectangleF(Margin + horizontalOffset, Margin, CSng(renderingWidth), CSng(_scaledGalleryItemHeight))

            graphics.DrawString(text, font, FontBrush, rectangle, GraphicStringFormat)
        End Using
    End Sub

    ''' <summary>
    ''' Gets the tooltip text from the format at index
    ''' </summary>
    ''' <param name="index">Index of the gallery item</param>
    ''' <returns>Tooltip text</returns>
    Public Function BuildTooltip(index As Integer) As String
        ' A new NumberFormat is parsed from the stored custom format on every call, so the tooltip
        ' shows the format string as that parser returns it.
        Dim formatString As String = _formats(index).CustomFormat
        Dim format As NumberFormat = New NumberFormat(formatString)

        Return format.FormatString
    End Function
End Class
End Namespace
