' Replaces one theme color with a PowerPoint color-scheme color in fonts, underlines, fills and
' outlines. Each entry point passes its color formats to a check on ObjectThemeColor. Only formats
' whose theme color equals the stored one get their SchemeColor set, and all others are left
' unchanged.
Imports Microsoft.Office.Core
Imports PowerPointInterop = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.ColorReplacement

Namespace Tools.Office

    Friend Class ThemeColorToColorSchemeReplacementAction
        Implements IColorReplacementAction

        Private ReadOnly _fromColor As MsoThemeColorIndex
        Private ReadOnly _toColorSchemeIndex As PowerPointInterop.PpColorSchemeIndex

        Public Sub New(fromColor As MsoThemeColorIndex, toColorSchemeIndex As PowerPointInterop.PpColorSchemeIndex)
            _fromColor = fromColor
            _toColorSchemeIndex = toColorSchemeIndex
        End Sub

        Public Sub ReplaceInFont(font As PowerPointInterop.Font) Implements IColorReplacementAction.ReplaceInFont
            ReplaceColor(font.Color)
        End Sub

        Public Sub ReplaceInUnderline(format As ColorFormat) Implements IColorReplacementAction.ReplaceInUnderline
            ' Underlines arrive as an Office Core ColorFormat rather than the PowerPoint one, so
            ' the check is repeated here and the scheme index is converted with CInt.
            Select Case format.ObjectThemeColor
                Case _fromColor
                    format.SchemeColor = CInt(_toColorSchemeIndex)
            End Select
        End Sub

        Public Sub ReplaceInFill(fillFormat As PowerPointInterop.FillFormat) Implements IColorReplacementAction.ReplaceInFill
            ' Back and fore colors are checked independently, so either, both or neither may
            ' change.
            ReplaceColor(fillFormat.BackColor)
            ReplaceColor(fillFormat.ForeColor)
        End Sub

        Public Sub ReplaceInOutline(line As PowerPointInterop.LineFormat) Implements IColorReplacementAction.ReplaceInOutline
            ReplaceColor(line.BackColor)
            ReplaceColor(line.ForeColor)
        End Sub

        Private Sub ReplaceColor(colorFormat As PowerPointInterop.ColorFormat)
            Select Case colorFormat.ObjectThemeColor
                Case _fromColor
                    colorFormat.SchemeColor = _toColorSchemeIndex
            End Select
        End Sub
    End Class


End Namespace
