' Reads the ten base colors of the presentation's slide master theme (Light1, Dark1, Light2,
' Dark2, Accent1 to Accent6) and turns each into a System.Drawing.Color, leaving out the two
' hyperlink slots. The theme object is fetched when GetThemeColors is called, but each scheme
' color is read only when the result is enumerated. The shared ThemeColorIndexes list pairs those
' same ten slots, in the same order, with the two hyperlink indexes.
Imports LorviLin.Engine.Tools.Office
Imports ppt = Microsoft.Office.Interop.PowerPoint
Imports System.Drawing
Imports LorviLin.Common.Style.Colors
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint


Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders

    Public Class PresentationThemeColorsProviderWithoutHyperLinkColor
        Implements IThemeColorsProvider

        Private ReadOnly _presentation As ppt.Presentation

        Public Sub New(presentation As ppt.Presentation)
            _presentation = presentation
        End Sub

        ''' <summary>
        ''' The returned sequence is lazy, so every enumeration queries the theme scheme again and
        ''' reflects its state at that moment.
        ''' </summary>
        Private Function IThemeColorsProvider_GetThemeColors() As IEnumerable(Of Color) Implements IThemeColorsProvider.GetThemeColors

            Dim theme = _presentation.SlideMaster.Theme

            Dim colors = {
                    MsoThemeColorSchemeIndex.msoThemeLight1,
                    MsoThemeColorSchemeIndex.msoThemeDark1,
                    MsoThemeColorSchemeIndex.msoThemeLight2,
                    MsoThemeColorSchemeIndex.msoThemeDark2,
                    MsoThemeColorSchemeIndex.msoThemeAccent1,
                    MsoThemeColorSchemeIndex.msoThemeAccent2,
                    MsoThemeColorSchemeIndex.msoThemeAccent3,
                    MsoThemeColorSchemeIndex.msoThemeAccent4,
                    MsoThemeColorSchemeIndex.msoThemeAccent5,
                    MsoThemeColorSchemeIndex.msoThemeAccent6
                }.Select(Function(msoThemeColorSchemeIndice)
                             ' Colors is indexed by the scheme enum value, so the order of the
                             ' array above decides the order of the colors returned.
                             Dim themeColor = theme.ThemeColorScheme.Colors(msoThemeColorSchemeIndice)
                             Return LorviLin.Common.Style.Colors.ColorConverter.ColorOleToColor(themeColor.RGB)
                         End Function)

            Return colors
        End Function

        ''' <summary>
        ''' Twelve entries: the ten slots read above, in the same order, then Hyperlink and
        ''' FollowedHyperlink; the list is shared and can be replaced or changed through its setter.
        ''' </summary>
        Public Shared Property ThemeColorIndexes As New List(Of MsoThemeColorIndex)() From {
            MsoThemeColorIndex.msoThemeColorBackground1,
            MsoThemeColorIndex.msoThemeColorText1,
            MsoThemeColorIndex.msoThemeColorBackground2,
            MsoThemeColorIndex.msoThemeColorText2,
            MsoThemeColorIndex.msoThemeColorAccent1,
            MsoThemeColorIndex.msoThemeColorAccent2,
            MsoThemeColorIndex.msoThemeColorAccent3,
            MsoThemeColorIndex.msoThemeColorAccent4,
            MsoThemeColorIndex.msoThemeColorAccent5,
            MsoThemeColorIndex.msoThemeColorAccent6,
            MsoThemeColorIndex.msoThemeColorHyperlink,
            MsoThemeColorIndex.msoThemeColorFollowedHyperlink
        }

    End Class
End Namespace
