' Builds replacement actions that touch only font colors. The factory derives theme colors with
' brightness variations from the given slide's master theme and gets an applier for the
' destination color. The nested action recolors a font when its color exactly equals the source
' color and counts each such font. Its fill, outline and underline members do nothing, and Track
' reports the count as font metadata.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports LorviLin.Engine.PowerPoint.Helpers
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
    Public Class TrackableFontColorReplacementActionFactory
        Implements ITrackableColorReplacementActionFactory

        Private ReadOnly _colorsApplierFactory As IColorApplierFactory

        Public Sub New(colorsApplierFactory As IColorApplierFactory)
            _colorsApplierFactory = colorsApplierFactory
        End Sub

        Public Function BuildColorReplacementAction(activePresentationSlides As Slide, sourceColor As System.Drawing.Color, destinationColor As System.Drawing.Color, Optional isRecoloring As Boolean = True) As ITrackableColorReplacementAction Implements ITrackableColorReplacementActionFactory.BuildColorReplacementAction
            Dim themeColors As IEnumerable(Of ThemeColorWithBrightness) = ThemeColorVariationHelper.GetThemeColorsWithVariations(activePresentationSlides.Master.Theme.ThemeColorScheme)
            Dim colorApplier = _colorsApplierFactory.Create(themeColors, destinationColor)
            ' The action is built without the isRecoloring flag, so font colors are compared with
            ' the source color on every call.
            Return New FontTrackableColorReplacementAction(sourceColor, colorApplier)
        End Function

        Private Class FontTrackableColorReplacementAction
            Implements ITrackableColorReplacementAction

            ''' <summary>
            ''' The source color is held in OLE form so it compares directly with Font.Color.RGB.
            ''' </summary>
            Private ReadOnly _sourceColorOle As Integer
            Private ReadOnly _colorApplier As IColorApplier
            ''' <summary>
            ''' Counts fonts recolored; each matching font adds exactly 1.
            ''' </summary>
            Private _remplacementCount As Integer = 0

            Public Sub New(sourceColor As System.Drawing.Color, colorApplierApplier As IColorApplier)
                _sourceColorOle = System.Drawing.ColorTranslator.ToOle(sourceColor)
                _colorApplier = colorApplierApplier
            End Sub

            ''' <summary>
            ''' These no-op members keep fills, outlines and underlines untouched by this action.
            ''' </summary>
            Public Sub ReplaceInFill(fillFormat As FillFormat) Implements ITrackableColorReplacementAction.ReplaceInFill
            End Sub

            Public Sub ReplaceInOutline(line As LineFormat) Implements ITrackableColorReplacementAction.ReplaceInOutline
            End Sub

            Public Sub ReplaceInFont(font As Microsoft.Office.Interop.PowerPoint.Font) Implements ITrackableColorReplacementAction.ReplaceInFont
                ' The comparison is an exact RGB match; a font whose color differs from the source
                ' in any channel is skipped and not counted.
                If font.Color.RGB = _sourceColorOle Then
                    _colorApplier.ApplyOn(font.Color)
                    _remplacementCount += 1
                End If
            End Sub

            Public Sub ReplaceInUnderline(format As Microsoft.Office.Core.ColorFormat) Implements ITrackableColorReplacementAction.ReplaceInUnderline
            End Sub

            Public Sub Track() Implements ITrackableColorReplacementAction.Track
                ' The metadata marks only replaceFontColors as True and carries the running count.
                Dim metadata As RecoloringToolMetadata = RecoloringToolMetadata.ReplacedFonts(_remplacementCount)
                StatsTracker.TrackSingleAction(LorviLinActions.PPTConversionToolsColorsTabApply, metadata)
            End Sub
        End Class
    End Class
End Namespace
