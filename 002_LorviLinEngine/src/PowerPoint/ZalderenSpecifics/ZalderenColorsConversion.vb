' Recolors a destination presentation so that colors derived from the source presentation's theme
' become the matching colors of the destination theme. At construction it builds a lookup from OLE
' color values to replacers. For every theme color slot, six tint/shade variations are computed in
' both presentations and paired by position, and each source variation is widened to its
' neighbours within ±2 per channel. ConvertColors then walks the destination slides through a
' decorator chain of slide, shape, table, row and cell replacers. It does this first with that RGB
' lookup and then with a pass that turns theme colors into scheme colors.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Office
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.ZalderenSpecifics

    Friend Class ZalderenColorsConversion

        ''' <summary>
        ''' Theme slots whose destination counterpart differs from the source slot. A source Accent1
        ''' is matched to the destination's Dark1, and every other slot maps to itself through
        ''' GetValueOrDefault. The same entries drive the theme-color pass, which moves Accent1
        ''' theme references to the foreground scheme color.
        ''' </summary>
        Private Shared ReadOnly ColorSchemeConversionMap As New _
            Dictionary(Of MsoThemeColorSchemeIndex, MsoThemeColorSchemeIndex) From
            {
                {MsoThemeColorSchemeIndex.msoThemeAccent1, MsoThemeColorSchemeIndex.msoThemeDark1}
            }

        Private ReadOnly _destinationPresentation As Presentation
        ''' <summary>
        ''' Keyed by source OLE color value and built once in the constructor, so later theme edits
        ''' to either presentation do not show up here.
        ''' </summary>
        Private ReadOnly _rgbColorReplacersMap As Dictionary(Of Integer, FormatColorReplacer)
        Private ReadOnly _slideColorReplacer As ISlidesColorReplacer
        Private ReadOnly _sourcePresentation As Presentation
        Private ReadOnly _status As IStatusDisplay

        Public Sub New(sourcePresentation As Presentation, destinationPresentation As Presentation, status As IStatusDisplay)
            _sourcePresentation = sourcePresentation
            _destinationPresentation = destinationPresentation
            _status = status

            ' Must follow the presentation assignments above, because building the map reads both
            ' presentations' slide master themes.
            _rgbColorReplacersMap = GetColorReplacersMap()
            _slideColorReplacer = ComposeZalderenSpecificSlideColorReplacer()
        End Sub

        ''' <summary>
        ''' The RGB pass runs to completion before the theme pass, and an exception in the RGB pass
        ''' means the theme pass never runs.
        ''' </summary>
        Public Sub ConvertColors()
            ConvertRgbColors()
            ConvertThemeColors()
        End Sub

        ''' <summary>
        ''' A channel offset that would leave 0–255 falls back to the unchanged byte. For example,
        ''' 254 + 2 gives 254, so near the edges several candidates collapse to the same color.
        ''' </summary>
        Private Shared Function ApplyByteOffset(byteValue As Byte, offset As Integer) As Integer
            Dim offsetByteValue As Integer = byteValue + offset

            If offsetByteValue < 0 OrElse offsetByteValue > Byte.MaxValue Then
                Return byteValue
            End If

            Return offsetByteValue
        End Function

        ''' <summary>
        ''' Produces 5 × 5 × 5 = 125 OLE values around the input, covering every combination of
        ''' -2..2 on red, green and blue, including the input itself. Alpha is copied unchanged and
        ''' duplicates are kept.
        ''' </summary>
        Private Shared Function GetCloseColors(colorInt As Integer) As IEnumerable(Of Integer)
            Dim closeColors As New List(Of Integer)
            Dim inputColor As Color = ColorConverter.ColorOleToColor(colorInt)

            For xAxisOffset As Integer = -2 To 2
                For yAxisOffset As Integer = -2 To 2
                    For zAxisOffset As Integer = -2 To 2
                        Dim closeColorCandidate As Color = Color.FromArgb(
                            inputColor.A,
                            ApplyByteOffset(inputColor.R, xAxisOffset),
                            ApplyByteOffset(inputColor.G, yAxisOffset),
                            ApplyByteOffset(inputColor.B, zAxisOffset))
                        closeColors.Add(ColorTranslator.ToOle(closeColorCandidate))
                    Next
                Next
            Next

            Return closeColors
        End Function

        ''' <summary>
        ''' DirectCast between the two enums converts by underlying integer value, so this relies on
        ''' both enums numbering the theme slots alike.
        ''' </summary>
        Private Shared Function ToMsoThemeColorIndex(schemeColorIndex As MsoThemeColorSchemeIndex) As MsoThemeColorIndex
            Return DirectCast(schemeColorIndex, MsoThemeColorIndex)
        End Function

        ''' <summary>
        ''' The single shapeColorReplacer serves both free-standing shapes and table cells. The
        ''' single rowColorReplacer is shared by the generic table replacer and the Zalderen table
        ''' decorator, so every path applies the same replacement logic. The outermost decorator
        ''' also receives the status display.
        ''' </summary>
        Private Function ComposeZalderenSpecificSlideColorReplacer() As ISlidesColorReplacer
            Dim shapeColorReplacer As New ZalderenSpecificShapeColorReplacer(
                New ShapeColorReplacer(
                    New TextFrameColorReplacer(),
                    New TextFrame2ColorReplacer()))
            Dim rowColorReplacer As RowColorReplacer = New RowColorReplacer(
                New CellColorReplacer(shapeColorReplacer))
            Dim tableColorReplacer As New ZalderenSpecificTableColorReplacer(
                New TableColorReplacer(rowColorReplacer),
                rowColorReplacer)

            Dim slideColorReplacer As ISlidesColorReplacer = New ZalderenAutoSlideConverterColorReplacer(
                New SlideColorReplacer(
                    New AmbiguousShapeColorReplacer(
                        shapeColorReplacer,
                        tableColorReplacer)),
                _status)

            Return slideColorReplacer
        End Function

        Private Sub ConvertRgbColors()
            _slideColorReplacer.Replace(_destinationPresentation.SlideList(), New ZalderenColorReplacementAction(_rgbColorReplacersMap))
        End Sub

        Private Sub ConvertThemeColors()
            ColorSchemeConversionMap.ForEach(
                Sub(pair)
                    ' Any failure is logged with its message and rethrown as an
                    ' ErrorMessageException carrying a localized message; the original exception
                    ' is not attached.
                    Try
                        Dim replacementAction As New ThemeColorToColorSchemeReplacementAction(ToMsoThemeColorIndex(pair.Key), PpColorSchemeIndex.ppForeground)

                        _slideColorReplacer.Replace(_destinationPresentation.SlideList(), replacementAction)
                    Catch ex As Exception
                        Log.Error("Could not recolor: " & ex.Message)
                        Throw New ErrorMessageException(Messages.PowerPoint.RecoloringTool.Error)
                    End Try
                End Sub)
        End Sub

        ''' <summary>
        ''' Each of the 125 neighbours of fromColorOle is paired with the same target, so slightly
        ''' shifted source colors still map to the exact destination color.
        ''' </summary>
        Private Function GetCloseColorsVariations(fromColorOle As Integer, toColorOle As Integer) As IEnumerable(Of (Integer, Integer))
            Return GetCloseColors(fromColorOle).Select(Function(closeColorOle) (closeColorOle, toColorOle))
        End Function

        Private Function GetColorReplacersMap() As Dictionary(Of Integer, FormatColorReplacer)
            Dim themeColorSchemeIndexes As IEnumerable(Of MsoThemeColorSchemeIndex) = _
                [Enum].GetValues(GetType(MsoThemeColorSchemeIndex)).Cast(Of MsoThemeColorSchemeIndex)
            Dim colorReplacerPairs As IEnumerable(Of (Integer, Integer)) = _
                themeColorSchemeIndexes.SelectMany(AddressOf GetThemeColorVariationsConversionPairs)

            ' Neighbourhoods of different slots or variations can overlap and share source values.
            ' DistinctBy keeps one pair per source value so that ToDictionary does not throw on
            ' duplicate keys.
            Return colorReplacerPairs.DistinctBy(Function(pair) pair.Item1).ToDictionary(
              Function(pair) pair.Item1,
              Function(pair) New FormatColorReplacer(pair.Item1, pair.Item2))
        End Function

        ''' <summary>
        ''' Source variation i is paired with destination variation i, which works because both
        ''' lists always hold six entries. Each slot therefore contributes 6 × 125 = 750 pairs
        ''' before de-duplication.
        ''' </summary>
        Private Function GetThemeColorVariationsConversionPairs(themeColorSchemeIndex As MsoThemeColorSchemeIndex) As IEnumerable(Of (Integer, Integer))
            Dim sourceColorVariations As List(Of Integer) = GetColorVariations(_sourcePresentation, themeColorSchemeIndex)
            Dim destColorSchemeIndex As MsoThemeColorSchemeIndex = ColorSchemeConversionMap.GetValueOrDefault(
                themeColorSchemeIndex, themeColorSchemeIndex)
            Dim destinationColorVariations As List(Of Integer) = GetColorVariations(_destinationPresentation, destColorSchemeIndex)

            Return sourceColorVariations.SelectMany(Function(key, index)
                                                        Return GetCloseColorsVariations(key, destinationColorVariations(index))
                                                    End Function)
        End Function

        Private Shared Function GetColorVariations(presentation As Presentation, themeColorSchemeIndex As MsoThemeColorSchemeIndex) As List(Of Integer)
            Dim hsl As ColorHSL = GetThemeColorHsl(presentation, themeColorSchemeIndex)

            ' Index 0 always has tint/shade 0, so the first variation is the theme color itself.
            Return Enumerable.Range(0, 6).Select(Function(index) GetColorVariation(hsl, index)).ToList
        End Function

        Private Shared Function GetThemeColorHsl(presentation As Presentation, csi As MsoThemeColorSchemeIndex) As ColorHSL
            ' Reads the slot from the theme of the presentation's SlideMaster.
            Dim themeColor As Integer = presentation.SlideMaster.Theme.ThemeColorScheme.Colors(csi).RGB
            Dim color As System.Drawing.Color = ColorConverter.ColorOleToColor(themeColor)

            Return ColorConverter.RgbToHsl(color)
        End Function

        Private Shared Function GetColorVariation(hsl As ColorHSL, index As Integer) As Integer
            Dim tintAndShade As Double = SelectTintAndShade(hsl, index)
            Dim variationHsl As ColorHSL = ApplyTintAndShade(hsl, tintAndShade)

            Return HslToRgb(variationHsl)
        End Function

        ''' <summary>
        ''' Chooses the tint/shade table by the base color's lightness band. Very dark and dark
        ''' colors get only tints, bright ones get only shades, and mid-range colors get three tints
        ''' followed by two shades. For L = 0.5, variation 1 uses 0.8 and variation 4 uses -0.25.
        ''' </summary>
        Private Shared Function SelectTintAndShade(hsl As ColorHSL, variationIndex As Integer) As Double
            Const VeryDarkLightnessStart As Double = 0.001
            Const DarkLightnessStart As Double = 0.2
            Const BrightLightnessStart As Double = 0.8
            Const VeryBrightLightnessStart As Double = 0.999
            Dim tintsAndShades As Double() = Nothing
            Dim lightness As Double = hsl.L

            If lightness < VeryDarkLightnessStart Then
                tintsAndShades = {0, 0.5, 0.35, 0.25, 0.15, 0.05}
            ElseIf lightness < DarkLightnessStart Then
                tintsAndShades = {0, 0.9, 0.75, 0.5, 0.25, 0.1}
            ElseIf lightness < BrightLightnessStart Then
                tintsAndShades = {0, 0.8, 0.6, 0.4, -0.25, -0.5}
            ElseIf lightness < VeryBrightLightnessStart Then
                tintsAndShades = {0, -0.1, -0.25, -0.5, -0.75, -0.9}
            Else
                tintsAndShades = {0, -0.05, -0.15, -0.25, -0.35, -0.5}
            End If

            Return tintsAndShades(variationIndex)
        End Function

        ''' <summary>
        ''' Positive values move lightness toward 1 by that fraction of the remaining gap, and other
        ''' values scale it toward 0. With L = 0.5, a tint of 0.8 gives 0.5 + 0.5 × 0.8 = 0.9, and a
        ''' shade of -0.25 gives 0.5 − 0.125 = 0.375. Hue and saturation are kept.
        ''' </summary>
        Private Shared Function ApplyTintAndShade(hsl As ColorHSL, tintAndShade As Double) As ColorHSL
            Dim lightness As Double

            If tintAndShade > 0 Then
                lightness = hsl.L + (1 - hsl.L) * tintAndShade
            Else
                lightness = hsl.L + hsl.L * tintAndShade
            End If

            Return New ColorHSL(hsl.H, hsl.S, lightness)
        End Function

        ''' <summary>
        ''' Passes the Color through its HTML hex form to obtain the OLE integer that serves as a
        ''' dictionary key in the replacer map.
        ''' </summary>
        Private Shared Function HslToRgb(hsl As ColorHSL) As Integer
            Dim color As Color = ColorConverter.HslToRgb(hsl)
            Dim hexaColor As String = ColorConverter.ConvertColorToHtmlHexa(color)

            Return ColorConverter.HexaToColorOle(hexaColor)
        End Function

    End Class

End Namespace
