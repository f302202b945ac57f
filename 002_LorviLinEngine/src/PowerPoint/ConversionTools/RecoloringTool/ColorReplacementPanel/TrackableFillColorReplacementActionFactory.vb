' Builds replacement actions that touch only fill colors. The factory expands the given slide's
' master theme colors into variations with brightness and asks the applier factory for an applier
' aimed at the destination color. The nested action compares a fill's fore and back colors with
' the source color and applies the destination on each match, counting the matches. Its outline,
' font and underline members do nothing, and Track reports the count as fill metadata.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports LorviLin.Engine.PowerPoint.Helpers
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
    Public Class TrackableFillColorReplacementActionFactory
        Implements ITrackableColorReplacementActionFactory

        Private ReadOnly _colorsApplierFactory As IColorApplierFactory

        Public Sub New(colorsApplierFactory As IColorApplierFactory)
            _colorsApplierFactory = colorsApplierFactory
        End Sub

        ''' <summary>
        ''' When isRecoloring is False, the action applies the destination to every color format it
        ''' receives, regardless of the source color.
        ''' </summary>
        Public Function BuildColorReplacementAction(activePresentationSlides As Slide, sourceColor As System.Drawing.Color, destinationColor As System.Drawing.Color, Optional isRecoloring As Boolean = True) As ITrackableColorReplacementAction Implements ITrackableColorReplacementActionFactory.BuildColorReplacementAction
            Dim themeColors As IEnumerable(Of ThemeColorWithBrightness) = ThemeColorVariationHelper.GetThemeColorsWithVariations(activePresentationSlides.Master.Theme.ThemeColorScheme)
            Dim colorApplier = _colorsApplierFactory.Create(themeColors, destinationColor)
            Return New FillTrackableColorReplacementAction(sourceColor, colorApplier, isRecoloring)
        End Function

        Private Class FillTrackableColorReplacementAction
            Implements ITrackableColorReplacementAction

            ''' <summary>
            ''' The source is stored in OLE form because ColorFormat.RGB is an OLE color; for
            ''' example Color.Red becomes 255, with red in the low byte.
            ''' </summary>
            Private ReadOnly _sourceColorOle As Integer
            Private ReadOnly _colorApplier As IColorApplier
            Private ReadOnly _isRecoloring As Boolean
            ''' <summary>
            ''' Counts individual color formats changed, so one fill can add up to 2.
            ''' </summary>
            Private _replacementCount As Integer = 0

            Public Sub New(sourceColor As System.Drawing.Color, colorApplierApplier As IColorApplier, isRecoloring As Boolean)
                _sourceColorOle = System.Drawing.ColorTranslator.ToOle(sourceColor)
                _colorApplier = colorApplierApplier
                _isRecoloring = isRecoloring
            End Sub

            Public Sub ReplaceInFill(fillFormat As FillFormat) Implements ITrackableColorReplacementAction.ReplaceInFill
                ReplaceInColorFormat(fillFormat.ForeColor)
                ReplaceInColorFormat(fillFormat.BackColor)
            End Sub

            Private Sub ReplaceInColorFormat(colorFormat As ColorFormat)
                If _isRecoloring Then
                    ' The match is exact on the RGB value: a color differing by a single unit in
                    ' any channel is left unchanged.
                    If colorFormat.RGB = _sourceColorOle Then
                        _colorApplier.ApplyOn(colorFormat)
                        _replacementCount += 1
                    End If
                Else
                    ' This branch never increments the count, so a run with isRecoloring False
                    ' tracks 0 recolored items.
                    _colorApplier.ApplyOn(colorFormat)
                End If
            End Sub

            ''' <summary>
            ''' These three members do nothing, so this action changes and counts fills only.
            ''' </summary>
            Public Sub ReplaceInOutline(line As LineFormat) Implements ITrackableColorReplacementAction.ReplaceInOutline
            End Sub

            Public Sub ReplaceInFont(font As Microsoft.Office.Interop.PowerPoint.Font) Implements ITrackableColorReplacementAction.ReplaceInFont
            End Sub

            Public Sub ReplaceInUnderline(format As Microsoft.Office.Core.ColorFormat) Implements ITrackableColorReplacementAction.ReplaceInUnderline
            End Sub

            Public Sub Track() Implements ITrackableColorReplacementAction.Track
                ' Sends the accumulated count under the colors-tab apply action; calling it twice
                ' would record the same count twice.
                Dim metadata As RecoloringToolMetadata = RecoloringToolMetadata.ReplacedFills(_replacementCount)
                StatsTracker.TrackSingleAction(LorviLinActions.PPTConversionToolsColorsTabApply, metadata)
            End Sub
        End Class
    End Class
End Namespace
