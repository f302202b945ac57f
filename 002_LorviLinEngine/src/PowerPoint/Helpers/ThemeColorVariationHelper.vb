Imports System.Drawing
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.Tools.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports ColorConverter = LorviLin.Common.Style.Colors.ColorConverter

Namespace PowerPoint.Helpers
    ''' <summary>
    ''' The colours a theme offers (each theme colour and its five tints and shades), so that a
    ''' literal colour can be bound back to the theme colour it shows.
    ''' </summary>
    Public NotInheritable Class ThemeColorVariationHelper

        ''' <summary>The ten colours of the Office palette: dark 1 to light 2 and the six accents.</summary>
        Private Shared ReadOnly PaletteIndexes As MsoThemeColorSchemeIndex() = {
            MsoThemeColorSchemeIndex.msoThemeDark1, MsoThemeColorSchemeIndex.msoThemeLight1,
            MsoThemeColorSchemeIndex.msoThemeDark2, MsoThemeColorSchemeIndex.msoThemeLight2,
            MsoThemeColorSchemeIndex.msoThemeAccent1, MsoThemeColorSchemeIndex.msoThemeAccent2,
            MsoThemeColorSchemeIndex.msoThemeAccent3, MsoThemeColorSchemeIndex.msoThemeAccent4,
            MsoThemeColorSchemeIndex.msoThemeAccent5, MsoThemeColorSchemeIndex.msoThemeAccent6}

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each palette colour at brightness 0 first, then its five variations. A colour shown
        ''' twice keeps the first entry for it.
        ''' </summary>
        Public Shared Function GetThemeColorsWithVariations(scheme As ThemeColorScheme) As IEnumerable(Of ThemeColorWithBrightness)
            Dim themeColors As New List(Of ThemeColorWithBrightness)
            For Each index In PaletteIndexes
                Dim baseOle As Integer = scheme.Colors(index).RGB
                themeColors.Add(New ThemeColorWithBrightness(index, 0, baseOle))
            Next
            For Each index In PaletteIndexes
                Dim baseHsl As ColorHSL = ColorConverter.RgbToHsl(ColorTranslator.FromOle(scheme.Colors(index).RGB))
                For variation = 1 To 5
                    Dim brightness = OfficeThemeColors.SelectBrightness(baseHsl, variation)
                    Dim variedColor = ColorConverter.HslToRgb(OfficeThemeColors.ApplyBrightness(baseHsl, brightness))
                    themeColors.Add(New ThemeColorWithBrightness(index, brightness, ColorTranslator.ToOle(variedColor)))
                Next
            Next
            Return themeColors
        End Function

        ''' <summary>
        ''' The theme colour of the active presentation's master that shows this colour, or
        ''' Nothing when none does.
        ''' </summary>
        Public Shared Function GetThemeColorFromColor(color As Color) As ThemeColorWithBrightness
            Dim scheme = Engine.PowerPoint.Application.ActivePresentation.SlideMaster.Theme.ThemeColorScheme
            Dim ole = ColorTranslator.ToOle(color)
            Return GetThemeColorsWithVariations(scheme).FirstOrDefault(Function(themeColor) themeColor.Ole = ole)
        End Function
    End Class
End Namespace
