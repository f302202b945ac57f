' Produces five brightness variations of a color by converting it to HSL, asking OfficeThemeColors
' for a brightness for each index from 1 to 5, applying that brightness and converting back to
' RGB. The instance method only delegates to the shared one, so the same results are available
' without an instance.
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers
    Public Class ColorVariator
        Implements IColorVariator

#Region "Public methods"

        Public Function GetVariations(color As System.Drawing.Color) As IEnumerable(Of System.Drawing.Color) Implements IColorVariator.GetVariations
            Return GetVariationsOf(color)
        End Function

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Retourne toutes les variations de la couleur spécifiée.
        ''' </summary>
        Public Shared Function GetVariationsOf(color As System.Drawing.Color) As IEnumerable(Of System.Drawing.Color)
            ' Range(1, 5) yields 1, 2, 3, 4, 5, so exactly five colors come back, recomputed on
            ' each enumeration.
            Return Enumerable.Range(1, 5).Select(Function(index) ColorVariator.GetColorVariation(color, index))
        End Function

        ''' <summary>
        ''' The HSL conversion of the source color is redone for each index.
        ''' </summary>
        Private Shared Function GetColorVariation(color As System.Drawing.Color, index As Integer) As System.Drawing.Color
            Dim colorHsl = LorviLin.Common.Style.Colors.ColorConverter.RgbToHsl(color)
            Dim brightness = LorviLin.Engine.Tools.Office.OfficeThemeColors.SelectBrightness(colorHsl, index)
            Dim newColorHsl = LorviLin.Engine.Tools.Office.OfficeThemeColors.ApplyBrightness(colorHsl, brightness)
            Return LorviLin.Common.Style.Colors.ColorConverter.HslToRgb(newColorHsl)
        End Function

#End Region
    End Class
End Namespace
