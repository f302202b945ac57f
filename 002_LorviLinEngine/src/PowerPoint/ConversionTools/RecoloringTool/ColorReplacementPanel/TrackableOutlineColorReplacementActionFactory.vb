' Builds replacement actions that touch only line (outline) colors. The factory derives theme
' colors with brightness variations from the given slide's master theme and gets an applier for
' the destination color. The nested action checks a line's fore and back colors independently
' against the source color, applying the destination and counting each match. Fill, font and
' underline members do nothing, and Track reports the count as outline metadata.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports LorviLin.Engine.PowerPoint.Helpers
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
    Public Class TrackableOutlineColorReplacementActionFactory
        Implements ITrackableColorReplacementActionFactory

        Private ReadOnly _colorsApplierFactory As IColorApplierFactory

        Public Sub New(colorsApplierFactory As IColorApplierFactory)
            _colorsApplierFactory = colorsApplierFactory
        End Sub

        Public Function BuildColorReplacementAction(activePresentationSlides As Slide, sourceColor As System.Drawing.Color, destinationColor As System.Drawing.Color, Optional isRecoloring As Boolean = True) As ITrackableColorReplacementAction Implements ITrackableColorReplacementActionFactory.BuildColorReplacementAction
            Dim themeColors As IEnumerable(Of ThemeColorWithBrightness) = ThemeColorVariationHelper.GetThemeColorsWithVariations(activePresentationSlides.Master.Theme.ThemeColorScheme)
            Dim colorApplier = _colorsApplierFactory.Create(themeColors, destinationColor)
            Return New OutlineTrackableColorReplacementAction(sourceColor, colorApplier, isRecoloring)
        End Function

        Private Class OutlineTrackableColorReplacementAction
            Implements ITrackableColorReplacementAction

            ''' <summary>
            ''' The source color is held in OLE form so it compares directly with ColorFormat.RGB.
            ''' </summary>
            Private ReadOnly _sourceColorOle As Integer
            Private ReadOnly _colorApplier As IColorApplier
            Private ReadOnly _isRecoloring As Boolean
            ''' <summary>
            ''' Counts color formats changed, not lines: one line whose fore and back colors both
            ''' equal the source adds 2.
            ''' </summary>
            Private _remplacementCount As Integer = 0

            Public Sub New(sourceColor As System.Drawing.Color, colorApplierApplier As IColorApplier, isRecoloring As Boolean)
                _sourceColorOle = System.Drawing.ColorTranslator.ToOle(sourceColor)
                _colorApplier = colorApplierApplier
                _isRecoloring = isRecoloring
            End Sub

            Public Sub ReplaceInFill(fillFormat As FillFormat) Implements ITrackableColorReplacementAction.ReplaceInFill
            End Sub

            Public Sub ReplaceInOutline(line As LineFormat) Implements ITrackableColorReplacementAction.ReplaceInOutline
                ' ForeColor and BackColor are tested separately, so a line with only a matching
                ' back color still has that color replaced.
                If _isRecoloring Then
                    If line.ForeColor.RGB = _sourceColorOle Then
                        _colorApplier.ApplyOn(line.ForeColor)
                        _remplacementCount += 1
                    End If
                    If line.BackColor.RGB = _sourceColorOle Then
                        _colorApplier.ApplyOn(line.BackColor)
                        _remplacementCount += 1
                    End If
                Else
                    ' Without recoloring, both colors receive the destination and nothing is
                    ' counted, so Track reports 0.
                    _colorApplier.ApplyOn(line.ForeColor)
                    _colorApplier.ApplyOn(line.BackColor)
                End If
            End Sub

            ''' <summary>
            ''' These members do nothing, keeping this action limited to outlines.
            ''' </summary>
            Public Sub ReplaceInFont(font As Microsoft.Office.Interop.PowerPoint.Font) Implements ITrackableColorReplacementAction.ReplaceInFont
            End Sub

            Public Sub ReplaceInUnderline(format As Microsoft.Office.Core.ColorFormat) Implements ITrackableColorReplacementAction.ReplaceInUnderline
            End Sub

            Public Sub Track() Implements ITrackableColorReplacementAction.Track
                ' The metadata marks only replaceOutlineColors as True and carries the running
                ' count.
                Dim metadata As RecoloringToolMetadata = RecoloringToolMetadata.ReplacedOutlines(_remplacementCount)
                StatsTracker.TrackSingleAction(LorviLinActions.PPTConversionToolsColorsTabApply, metadata)
            End Sub
        End Class
    End Class
End Namespace
