' Captures a font's formatting (size, bold, italic, underline, name, color, theme color link and
' theme font) from an Excel range, Font or Font2, applies it back to ranges or chart fonts, and
' tests whether a range or chart font already carries it. The constructors read each value, and
' the Range constructor falls back to the first character's font when a cell-level property is
' DBNull. ApplyFormat and ApplyFormatToChartFont both write through SetFontProperties; the chart
' path retries through the TextFrame2 API if that fails. IsAlreadyAppliedToRange and
' FormatDetectedOnChartFont share HasSameProperties, then check underline and theme color
' separately. When OfficeVersionHelper reports 2010, a theme color is turned into a plain integer
' color through the first cell's interior.
Imports System.Runtime.Serialization
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ExcelToolbox.Styles
Imports LorviLin.Engine.Tools

Namespace ExcelToolbox.Formatting
    <SerializedIn("StyleLibraryPersistence", Method.SerializationBinder)>
    <Serializable>
    Public Class RngFont
        Inherits RngFormatItem

        ''' <summary>
        ''' Excel underline style; the Font2 constructor converts into it from an
        ''' MsoTextUnderlineType.
        ''' </summary>
        Public ReadOnly _underlined As XlUnderlineStyle

        Public ReadOnly Property ThemeFont() As XlThemeFont
            Get
                Return _themeFont
            End Get
        End Property

        ''' <summary>
        ''' xlThemeFontNone means no theme font is tracked, and HasSameThemeFont then compares by
        ''' font name instead.
        ''' </summary>
        Private _themeFont As XlThemeFont

        Public ReadOnly Property LinkedToTheme() As Boolean
            Get
                Return _linkedToTheme
            End Get
        End Property

        ''' <summary>
        ''' When True, the color comes from _oThemeColor and _oTintAndShade, and SetFontProperties
        ''' leaves Font.Color alone. Only the public ten-argument constructor can set it True.
        ''' </summary>
        Private _linkedToTheme As Boolean

        Public ReadOnly Property OThemeColor() As XlThemeColor
            Get
                Return _oThemeColor
            End Get
        End Property

        Private _oThemeColor As XlThemeColor

        Public ReadOnly Property OTintAndShade() As Double
            Get
                Return _oTintAndShade
            End Get
        End Property

        ''' <summary>
        ''' Compared against the font's TintAndShade rounded to four decimals, e.g. a font value of
        ''' -0.249977 reads as -0.25 and matches a stored -0.25.
        ''' </summary>
        Private _oTintAndShade As Double

        ''' <summary>
        ''' Integer color in the form Excel's Font.Color uses; it is written and compared only when
        ''' the font is not linked to the theme.
        ''' </summary>
        Friend _color As Integer
        Public ReadOnly _size As Single
        Friend ReadOnly _name As String
        Public ReadOnly _italic As Boolean
        Public ReadOnly _bold As Boolean

        ''' <summary>
        ''' Builds an unlinked font; _oThemeColor and _oTintAndShade keep their default value of 0.
        ''' </summary>
        Friend Sub New(size As Single, italic As Boolean, bold As Boolean, underlined As XlUnderlineStyle, name As String, color As Integer, themeFont As XlThemeFont)
            _linkedToTheme = False
            _size = size
            _italic = italic
            _bold = bold
            _underlined = underlined
            _name = name
            _color = color
            _themeFont = themeFont
        End Sub

        ''' <summary>
        ''' The only constructor that sets the theme link, theme color and tint from arguments.
        ''' </summary>
        Public Sub New(size As Single, italic As Boolean, bold As Boolean, underlined As XlUnderlineStyle, name As String,
                color As Integer, linkedToTheme As Boolean, themeColor As XlThemeColor, tintAndShade As Double, themeFont As XlThemeFont)
            _size = size
            _italic = italic
            _bold = bold
            _underlined = underlined
            _name = name
            _color = color
            _linkedToTheme = linkedToTheme
            _oThemeColor = themeColor
            _oTintAndShade = tintAndShade
            _themeFont = themeFont
        End Sub

        ''' <summary>
        ''' Has no DBNull fallback, so a property with mixed values (DBNull) fails when it is
        ''' converted to the field's type.
        ''' </summary>
        Friend Sub New(font As Font)
            _linkedToTheme = False
            _size = font.Size
            _italic = font.Italic
            _bold = font.Bold
            _underlined = font.Underline
            _name = font.Name
            _color = font.Color
            InitThemeFont(font)
        End Sub

        ''' <summary>
        ''' Color is taken from the fill's foreground RGB, and the theme font is set to none so that
        ''' later comparisons go by name.
        ''' </summary>
        Friend Sub New(font As Microsoft.Office.Core.Font2)
            _linkedToTheme = False
            _size = font.Size
            _italic = font.Italic
            _bold = font.Bold
            _underlined = ConvertUnderlineTypeToUnderlineStyle(font.UnderlineStyle)
            _name = font.Name
            _color = font.Fill.ForeColor.RGB
            _themeFont = XlThemeFont.xlThemeFontNone
        End Sub

        ''' <summary>
        ''' Reading ThemeFont can throw; any failure is stored as xlThemeFontNone.
        ''' </summary>
        Private Sub InitThemeFont(font As Font)
            Try
                _themeFont = font.ThemeFont
            Catch ex As Exception
                _themeFont = XlThemeFont.xlThemeFontNone
            End Try
        End Sub

        ''' <summary>
        ''' Writes only when the value differs, and swallows failures so the name, size and style
        ''' already set by SetFontProperties stay in place.
        ''' </summary>
        Private Sub TrySetThemeFont(font As Font)
            Try
                If font.ThemeFont <> ThemeFont Then
                    font.ThemeFont = ThemeFont
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Reads only the first cell. When a property is DBNull because the cell's text carries
        ''' mixed formatting, the first character's value is used. The theme font is always taken
        ''' from the first character.
        ''' </summary>
        Friend Sub New(rng As Range)
            Dim oFont As Font = rng.Cells(1, 1).font
            With oFont
                If TypeOf .Size Is DBNull Then
                    _size = rng.Cells(1, 1).Characters(1, 1).font.size
                Else
                    _size = .Size
                End If
                If TypeOf .Italic Is DBNull Then
                    _italic = rng.Cells(1, 1).Characters(1, 1).font.Italic
                Else
                    _italic = .Italic
                End If
                If TypeOf .Underline Is DBNull Then
                    _underlined = rng.Cells(1, 1).Characters(1, 1).font.Underline
                Else
                    _underlined = CType(.Underline, XlUnderlineStyle)
                End If
                If TypeOf .Name Is DBNull Then
                    _name = rng.Cells(1, 1).Characters(1, 1).font.Name
                Else
                    _name = .Name
                End If
                If TypeOf .Bold Is DBNull Then
                    _bold = rng.Cells(1, 1).Characters(1, 1).font.Bold
                Else
                    _bold = .Bold
                End If
                _themeFont = rng.Cells(1, 1).Characters(1, 1).font.themefont
            End With
            ' Color goes through the same DBNull fallback, in InitColor.
            InitColor(rng, oFont)

        End Sub

        ''' <summary>
        ''' Same pattern as the constructor: a DBNull cell color is replaced by the first
        ''' character's color.
        ''' </summary>
        Private Sub InitColor(rng As Range, font As Font)
            _linkedToTheme = False
            If TypeOf font.Color Is DBNull Then
                _color = rng.Cells(1, 1).Characters(1, 1).font.Color
            Else
                _color = font.Color
            End If
        End Sub

        ''' <summary>
        ''' Requires an active workbook. Uses the theme's minor Latin font name at size 12, color 0,
        ''' no bold, italic or underline, and no theme link.
        ''' </summary>
        Public Shared Function GetDefaultFont() As RngFont
            Dim wb As Workbook = Engine.Excel.Application.ActiveWorkbook
            Dim ff As String = wb.Theme.ThemeFontScheme.MinorFont.Item(MsoFontLanguageIndex.msoThemeLatin).Name
            Dim res As New RngFont(12, False, False, XlUnderlineStyle.xlUnderlineStyleNone, ff, 0, XlThemeFont.xlThemeFontNone)
            Return res
        End Function

        ''' <summary>
        ''' Exact comparison of every stored field, including the Double tint and a case-sensitive
        ''' name. HasSameThemeFont, by contrast, compares names case-insensitively.
        ''' </summary>
        Friend Overrides Function IsEqualTo(font As RngFormatItem) As Boolean
            If font Is Nothing Then
                Return False
            End If
            If TryCast(font, RngFont) Is Nothing Then
                Return False
            End If
            Dim res As Boolean = True
            Dim oFont As RngFont = CType(font, RngFont)
            res = res AndAlso oFont._bold = _bold
            res = res AndAlso oFont._color = _color
            res = res AndAlso oFont._italic = _italic
            res = res AndAlso oFont._oThemeColor = _oThemeColor
            res = res AndAlso oFont._linkedToTheme = _linkedToTheme
            res = res AndAlso oFont._name = _name
            res = res AndAlso oFont._oTintAndShade = _oTintAndShade
            res = res AndAlso oFont._size = _size
            res = res AndAlso oFont._underlined = _underlined
            res = res AndAlso oFont._themeFont = _themeFont
            Return res
        End Function

        ''' <summary>
        ''' The theme color is written before SetFontProperties, which skips Color for linked fonts,
        ''' so the theme color is not overwritten. On 2010 the linked color is written as a resolved
        ''' integer instead.
        ''' </summary>
        Public Overrides Sub ApplyFormat(rng As Range)
            Dim font As Font = rng.Font
            If _linkedToTheme Then
                If OfficeVersionHelper.GetMajorVersionNumber() = OfficeVersions.v2010 Then
                    Dim fontcolor As Integer = GetFontColorFor2010Machines(rng)
                    font.Color = fontcolor
                Else
                    font.ThemeColor = _oThemeColor
                    font.TintAndShade = _oTintAndShade
                End If
            End If

            SetFontProperties(font)
        End Sub

        ''' <summary>
        ''' A linked color is set as an RGB value from GetRgbColor rather than as a theme color. Any
        ''' failure, including one inside SetFontProperties, is retried through the TextFrame2 path.
        ''' </summary>
        Public Sub ApplyFormatToChartFont(font As Font)
            Try
                If _linkedToTheme Then
                    font.Color = Me.GetRgbColor()
                End If
                SetFontProperties(font)
            Catch
                SetFontPropertiesUsingTextFrame(font)
            End Try
        End Sub

        ''' <summary>
        ''' Color is written only for unlinked fonts; the theme font is attempted last and may be
        ''' skipped silently.
        ''' </summary>
        Private Sub SetFontProperties(font As Font)
            If Not _linkedToTheme Then
                font.Color = _color
            End If
            font.Name = _name
            font.Size = _size
            font.Bold = _bold
            font.Italic = _italic
            font.Underline = _underlined
            TrySetThemeFont(font)
        End Sub

        ''' <summary>
        ''' Reaches the chart element's TextFrame2 font through the font's parent ChartFormat. Any
        ''' failure is rethrown as an ErrorMessageException with the localized message that the font
        ''' is not supported on this chart element.
        ''' </summary>
        Private Sub SetFontPropertiesUsingTextFrame(font As Font)
            Try
                Dim cf = CType(font.Parent.Format, ChartFormat)
                Dim ft2 = cf.TextFrame2.TextRange.Font
                With ft2.Fill
                    ' The fill is made visible, fully opaque and solid so the RGB color actually
                    ' shows.
                    .Visible = MsoTriState.msoTrue
                    .ForeColor.RGB = Me.GetRgbColor()
                    .Transparency = 0.0F
                    .Solid()
                End With
                ft2.Name = _name
                ft2.Size = _size
                ' Booleans map to msoTrue or msoFalse; the underline is narrowed to none, single
                ' or double by ConvertUnderlineStyleToUnderlineType.
                ft2.Bold = If(_bold, MsoTriState.msoTrue, MsoTriState.msoFalse)
                ft2.Italic = If(_italic, MsoTriState.msoTrue, MsoTriState.msoFalse)
                ft2.UnderlineStyle = ConvertUnderlineStyleToUnderlineType(_underlined)
            Catch
                Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.FontNotSupportedOnChartElement)
            End Try
        End Sub

        ''' <summary>
        ''' ColorFinder receives the link flag, integer color, theme color and tint. Its
        ''' System.Drawing color is converted with ToOle into the integer form Excel's Color
        ''' property takes.
        ''' </summary>
        Friend Function GetRgbColor() As Integer
            Dim prov As New ColorFinder(_linkedToTheme, _color, _oThemeColor, _oTintAndShade)
            Return System.Drawing.ColorTranslator.ToOle(prov.GetRgbColor())
        End Function

        ''' <summary>
        ''' HasSameProperties runs first and rejects a font whose Underline is DBNull (through
        ''' IsFontValid), so the underline comparison below does not meet DBNull. Color is checked
        ''' there only for unlinked fonts; linked fonts are checked here.
        ''' </summary>
        Public Overrides Function IsAlreadyAppliedToRange(rng As Range) As Boolean
            Dim font As Font = rng.Font
            If Not HasSameProperties(font) Then
                Return False
            End If
            If Not font.Underline = _underlined Then ' Careful: problems with .Underline default to DbNull
                Return False
            End If
            If _linkedToTheme Then
                If OfficeVersionHelper.GetMajorVersionNumber() = OfficeVersions.v2010 Then
                    Dim intcol As Integer = GetFontColorFor2010Machines(rng)
                    Return font.Color = intcol
                Else
                    Try
                        ' Reading ThemeColor or TintAndShade may throw; that counts as not
                        ' applied.
                        Return font.ThemeColor = _oThemeColor AndAlso Math.Round(font.TintAndShade, 4) = _oTintAndShade
                    Catch ex As Exception
                        Return False
                    End Try
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Same order as IsAlreadyAppliedToRange, but a linked color is compared as RGB with
        ''' AlmostEquals instead of by theme color and tint.
        ''' </summary>
        Public Function FormatDetectedOnChartFont(font As Font) As Boolean
            If Not HasSameProperties(font) Then
                Return False
            End If
            If Not HasSameUnderlineThanChartFont(font) Then
                Return False
            End If
            If _linkedToTheme Then
                Try
                    Dim color = System.Drawing.ColorTranslator.FromOle(Me.GetRgbColor())
                    Dim color2 = System.Drawing.ColorTranslator.FromOle(font.Color)
                    Return color.AlmostEquals(color2)
                Catch ex As Exception
                    Return False
                End Try

            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Fails on any DBNull property. Size, bold, italic and theme font (or name) must match,
        ''' and for unlinked fonts the color must be present and equal.
        ''' </summary>
        Private Function HasSameProperties(font As Font) As Boolean
            If Not IsFontValid(font) Then
                Return False
            End If
            Dim res As Boolean = font.Size = _size AndAlso font.Bold = _bold AndAlso font.Italic = _italic AndAlso HasSameThemeFont(font)
            If Not _linkedToTheme Then
                If font.Color Is Nothing OrElse TypeOf font.Color Is DBNull Then
                    Return False
                Else
                    res = res AndAlso font.Color = _color
                End If
            End If
            Return res
        End Function

        ''' <summary>
        ''' On 2010 the underline is read from the chart element's TextFrame2 font, since Font does
        ''' not return it.
        ''' </summary>
        Private Function HasSameUnderlineThanChartFont(font As Font) As Boolean
            'Underline format not returned by Font
            If OfficeVersionHelper.GetMajorVersionNumber() = OfficeVersions.v2010 Then
                Return TryTestChartFontUnderlineFor2010(font)
            Else
                Return font.Underline = _underlined
            End If
        End Function

        ''' <summary>
        ''' Any failure reaching TextFrame2 counts as no match.
        ''' </summary>
        Private Function TryTestChartFontUnderlineFor2010(font As Font) As Boolean
            Try
                Dim cf = CType(font.Parent.Format, ChartFormat)
                Return cf.TextFrame2.TextRange.Font.UnderlineStyle = ConvertUnderlineStyleToUnderlineType(_underlined)
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Lossy mapping. Both double styles become a double line, and any other style that is not
        ''' none, e.g. xlUnderlineStyleSingleAccounting, becomes a single line.
        ''' </summary>
        Private Function ConvertUnderlineStyleToUnderlineType(underlineStyle As XlUnderlineStyle) As MsoTextUnderlineType
            Select Case underlineStyle
                Case XlUnderlineStyle.xlUnderlineStyleNone
                    Return MsoTextUnderlineType.msoNoUnderline
                Case XlUnderlineStyle.xlUnderlineStyleDouble
                    Return MsoTextUnderlineType.msoUnderlineDoubleLine
                Case XlUnderlineStyle.xlUnderlineStyleDoubleAccounting
                    Return MsoTextUnderlineType.msoUnderlineDoubleLine
                Case Else
                    Return MsoTextUnderlineType.msoUnderlineSingleLine
            End Select
        End Function

        ''' <summary>
        ''' Double and wavy double become double. The single, heavy, dashed, dotted, wavy, words and
        ''' mixed variants listed become single, and anything else becomes none.
        ''' </summary>
        Private Function ConvertUnderlineTypeToUnderlineStyle(underlineStyle As MsoTextUnderlineType) As XlUnderlineStyle
            Select Case underlineStyle
                Case MsoTextUnderlineType.msoUnderlineDoubleLine, MsoTextUnderlineType.msoUnderlineWavyDoubleLine
                    Return XlUnderlineStyle.xlUnderlineStyleDouble
                Case MsoTextUnderlineType.msoUnderlineSingleLine, MsoTextUnderlineType.msoUnderlineWavyLine, MsoTextUnderlineType.msoUnderlineDashLongHeavyLine, MsoTextUnderlineType.msoUnderlineDashLongLine, MsoTextUnderlineType.msoUnderlineWavyHeavyLine, MsoTextUnderlineType.msoUnderlineWords, MsoTextUnderlineType.msoUnderlineDotDotDashHeavyLine, MsoTextUnderlineType.msoUnderlineDotDashHeavyLine, MsoTextUnderlineType.msoUnderlineDotDotDashLine, MsoTextUnderlineType.msoUnderlineHeavyLine, MsoTextUnderlineType.msoUnderlineDashHeavyLine, MsoTextUnderlineType.msoUnderlineDashLine, MsoTextUnderlineType.msoUnderlineMixed, MsoTextUnderlineType.msoUnderlineDotDashLine, MsoTextUnderlineType.msoUnderlineDottedHeavyLine, MsoTextUnderlineType.msoUnderlineDottedLine
                    Return XlUnderlineStyle.xlUnderlineStyleSingle
                Case Else
                    Return XlUnderlineStyle.xlUnderlineStyleNone
            End Select
        End Function

        ''' <summary>
        ''' A DBNull value signals mixed formatting across the range, so such a font cannot be
        ''' compared field by field.
        ''' </summary>
        Private Function IsFontValid(font As Font) As Boolean
            If font.Name Is Nothing Then
                Return False
            End If
            If TypeOf font.Name Is DBNull OrElse TypeOf font.Bold Is DBNull OrElse TypeOf font.Size Is DBNull OrElse TypeOf font.Italic Is DBNull Then
                ' Careful: problems with .Name, .Bold, .Size, .Italic default to DbNull
                Return False
            End If
            If TypeOf font.Underline Is DBNull Then 'DbNull = MixedFormatting
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Resolves the theme color and tint to an integer by applying them briefly to the first
        ''' cell's interior and reading Interior.Color. The RngInterior captured beforehand is then
        ''' applied back to restore the cell's fill.
        ''' </summary>
        Private Function GetFontColorFor2010Machines(rng As Range) As Integer
            Dim int As New RngInterior(CType(rng.Cells(1, 1), Range))
            rng.Cells(1, 1).interior.themecolor = _oThemeColor
            rng.Cells(1, 1).interior.TintAndShade = _oTintAndShade
            Dim fontcolor As Integer = rng.Cells(1, 1).Interior.Color
            int.ApplyFormat(CType(rng.Cells(1, 1), Range))
            Return fontcolor
        End Function

        ''' <summary>
        ''' When a theme font is stored, the font's ThemeFont decides the result. If none is stored,
        ''' or reading it throws, names are compared case-insensitively, e.g. "Calibri" matches
        ''' "calibri".
        ''' </summary>
        Private Function HasSameThemeFont(font As Font) As Boolean
            Try
                If ThemeFont <> XlThemeFont.xlThemeFontNone Then
                    Return font.ThemeFont = ThemeFont
                End If
            Catch
                ' Do nothing
            End Try

            Return CStr(font.Name).ToLower = _name.ToLower
        End Function
    End Class
End Namespace
