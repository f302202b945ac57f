' Walks the runs of a legacy TextRange and hands each run's Font, then its paragraph bullet Font,
' to the action's font step.
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class TextFrameColorReplacer
        Implements ITextFrameColorReplacer

        Public Sub Replace(ByVal textRange As PPT.TextRange, ByVal colorReplacementAction As IColorReplacementAction) Implements ITextFrameColorReplacer.Replace
            For Each run As PPT.TextRange In textRange.Runs
                ReplaceInSingleRun(run, colorReplacementAction)
            Next
        End Sub

        Private Sub ReplaceInSingleRun(ByVal run As PPT.TextRange, ByVal colorReplacementAction As IColorReplacementAction)
            colorReplacementAction.ReplaceInFont(run.Font)
            ReplaceInBulletFont(run, colorReplacementAction)
        End Sub

        Private Sub ReplaceInBulletFont(ByVal run As PPT.TextRange, ByVal colorReplacementAction As IColorReplacementAction)
            ' Bullets carry their own font color apart from the run text; runs of one paragraph
            ' share that bullet, so its font may be handled once per run.
            colorReplacementAction.ReplaceInFont(run.ParagraphFormat.Bullet.Font)
        End Sub
    End Class
End Namespace
