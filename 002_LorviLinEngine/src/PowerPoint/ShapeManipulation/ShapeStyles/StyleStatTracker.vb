Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ShapeManipulation.ShapeStyles
    ''' <summary>
    ''' Records usage statistics for style creation and application.
    ''' </summary>
    Class StyleStatTracker

        Public Sub TrackApplyStyleStat(styleApplier As IStyleApplier, isPreview As Boolean)
            ' Matches the exact runtime type, so a subclass of either applier records nothing.
            ' Text style previews are not recorded, only final applies.
            Select Case styleApplier.[GetType]()
                Case GetType(ShapeStyleApplier)
                    If isPreview Then
                        StatsTracker.TrackSingleAction(LorviLinActions.PPTPreviewApplyShapeStyle)
                    Else
                        StatsTracker.TrackSingleAction(LorviLinActions.PPTApplyShapeStyle)
                    End If
                    Exit Select
                Case GetType(TextRangeStyleApplier)
                    If Not isPreview Then
                        StatsTracker.TrackSingleAction(LorviLinActions.PPTApplyTextStyle)
                    End If
                    Exit Select
            End Select
        End Sub

        Public Sub TrackCreateStyleStat()

            ' Admins and integrators count as saving a format; any other user counts as opening
            ' format management.
            If OptionSystem.IsAdminOrIntegrator Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTAddShapeStyleAdmin)
            Else
                StatsTracker.TrackSingleAction(LorviLinActions.OpenFormatManagement)
            End If
        End Sub
    End Class
End Namespace
