Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="TextRange"/>: colour and bullets.
    ''' </summary>
    Public Module PptTextRangeFormatExtensions

        ''' <summary>
        ''' Sets the text colour, linked to the theme colour when one is given; a range that
        ''' refuses it is logged and left as it is.
        ''' </summary>
        <Extension>
        Public Sub SaferApplyThemeColor(textRange As TextRange, color As System.Drawing.Color, themeColor As Global.LorviLin.Engine.PowerPoint.Helpers.ThemeColorWithBrightness)
            Try
                textRange.Font.Color.RGB = System.Drawing.ColorTranslator.ToOle(color)
                If themeColor IsNot Nothing Then
                    textRange.Font.Color.ObjectThemeColor = CType(themeColor.ColorSchemeIndex, MsoThemeColorIndex)
                    textRange.Font.Color.Brightness = themeColor.Brightness
                End If
            Catch ex As Exception
                Log.Warning($"Colour could not be applied to text: {ex.Message}")
            End Try
        End Sub

        <Extension>
        Public Function HasBullets(textRange As TextRange) As Boolean
            Return textRange.ParagraphFormat.Bullet.Type <> PpBulletType.ppBulletNone
        End Function

    End Module
End Namespace
