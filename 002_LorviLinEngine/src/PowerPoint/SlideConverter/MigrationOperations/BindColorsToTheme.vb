' Ties literal RGB colours on slides to the first slide master's theme, so that they follow later
' theme changes. ExecuteAsync reads that master's theme colours, including their brightness
' variations, and gives them to a private BindColorToTheme action. The injected
' ISlidesColorReplacer then walks the slides and calls the action's fill, outline, font and
' underline hooks. Each hook converts a colour only when it is plain RGB and exactly equals one of
' the theme variations. All the work runs synchronously, and the returned task is already
' complete.
Imports System.Collections.Generic
Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.Helpers
Imports LorviLin.Engine.Tools.Extensions
Imports Office = Microsoft.Office.Core

Namespace PowerPoint.SlideConverter.MigrationOperations
    Public Class BindColorsToTheme
        Implements IMigrationOperation

        Private ReadOnly _slidesColorReplacer As ColorReplacement.ColorReplacers.ISlidesColorReplacer

        Public Sub New(slidesColorReplacer As ColorReplacement.ColorReplacers.ISlidesColorReplacer)
            _slidesColorReplacer = slidesColorReplacer
        End Sub

        Public ReadOnly Property OperationName As String = Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingColorsFonts Implements IMigrationOperation.OperationName

        ''' <summary>
        ''' The same SlideRange object is returned whether or not anything changed, so the next
        ''' operation in the sequence receives the same slides.
        ''' </summary>
        Public Function ExecuteAsync(slideRange As SlideRange) As Task(Of SlideRange) Implements IMigrationOperation.ExecuteAsync
            Dim slides As List(Of Slide) = slideRange.ToList()
            ' An empty range must stop here, because the next line indexes slideRange(1) and there
            ' would be no slide to read a master from.
            If Not slides.Any() Then
                Return Task.FromResult(slideRange)
            End If
            ' The first slide's master supplies the theme for every slide in the range, so all
            ' slides are bound against the same palette.
            Dim themeColors = ThemeColorVariationHelper.GetThemeColorsWithVariations(slideRange(1).Master.Theme.ThemeColorScheme)
            _slidesColorReplacer.Replace(slides, New BindColorToTheme(themeColors))
            Return Task.FromResult(slideRange)
        End Function

        ''' <summary>
        ''' Rewrites each matched colour in place, keeping the look it has and making it reference
        ''' the theme.
        ''' </summary>
        Private Class BindColorToTheme
            Implements ColorReplacement.IColorReplacementAction

            Private ReadOnly _themeColors As IEnumerable(Of ThemeColorWithBrightness)

            Public Sub New(themeColors As IEnumerable(Of ThemeColorWithBrightness))
                _themeColors = themeColors
            End Sub

            Public Sub ReplaceInFill(fillFormat As FillFormat) Implements ColorReplacement.IColorReplacementAction.ReplaceInFill
                ' Only visible solid fills are touched; gradients, patterns, pictures and hidden
                ' fills keep their colours.
                If fillFormat.Type <> Office.MsoFillType.msoFillSolid OrElse Not fillFormat.Visible.ToBoolean() Then
                    Return
                End If
                TryBindPptColorFormatToTheme(fillFormat.BackColor)
                TryBindPptColorFormatToTheme(fillFormat.ForeColor)
            End Sub

            Public Sub ReplaceInOutline(line As LineFormat) Implements ColorReplacement.IColorReplacementAction.ReplaceInOutline
                If Not line.Visible.ToBoolean() Then
                    Return
                End If
                TryBindPptColorFormatToTheme(line.BackColor)
                TryBindPptColorFormatToTheme(line.ForeColor)
            End Sub

            Public Sub ReplaceInFont(font As Font) Implements ColorReplacement.IColorReplacementAction.ReplaceInFont
                TryBindPptColorFormatToTheme(font.Color)
            End Sub

            ''' <summary>
            ''' Colours that are already theme, scheme or mixed are skipped by the type check. The
            ''' lookup takes the first variation whose Ole value equals the RGB, so when two
            ''' variations share a value, the earlier one in the helper's list wins. Example: an RGB
            ''' that matches a variation with Brightness 0.4 becomes that variation's scheme index
            ''' with Brightness 0.4. Colours with no exact match are left unchanged.
            ''' </summary>
            Private Sub TryBindPptColorFormatToTheme(colorformat As ColorFormat)
                If colorformat.Type <> Office.MsoColorType.msoColorTypeRGB Then
                    Return
                End If
                Dim themeColor = _themeColors.FirstOrDefault(Function(x) x.Ole = colorformat.RGB)
                If themeColor Is Nothing Then
                    Return
                End If
                ' The theme index is assigned before Brightness, so the brightness is applied to
                ' the newly bound theme colour.
                colorformat.ObjectThemeColor = CType(themeColor.ColorSchemeIndex, Office.MsoThemeColorIndex)
                colorformat.Brightness = themeColor.Brightness
            End Sub

            Public Sub ReplaceInUnderline(format As Office.ColorFormat) Implements ColorReplacement.IColorReplacementAction.ReplaceInUnderline
                TryBindOfficeColorFormatToTheme(format)
            End Sub

            ''' <summary>
            ''' Same logic as TryBindPptColorFormatToTheme, repeated because underline colours use
            ''' the Office core ColorFormat type rather than the PowerPoint one.
            ''' </summary>
            Private Sub TryBindOfficeColorFormatToTheme(colorformat As Office.ColorFormat)
                If colorformat.Type <> Office.MsoColorType.msoColorTypeRGB Then
                    Return
                End If
                Dim themeColor = _themeColors.FirstOrDefault(Function(x) x.Ole = colorformat.RGB)
                If themeColor Is Nothing Then
                    Return
                End If
                colorformat.ObjectThemeColor = CType(themeColor.ColorSchemeIndex, Office.MsoThemeColorIndex)
                colorformat.Brightness = themeColor.Brightness
            End Sub
        End Class
    End Class
End Namespace
