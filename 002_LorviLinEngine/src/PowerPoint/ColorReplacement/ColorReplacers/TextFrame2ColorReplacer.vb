' Walks the runs of a TextRange2 and passes each run's Font2 underline color to the action's
' underline step; fill, font and outline colors are not touched here.
Imports Microsoft.Office.Core

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class TextFrame2ColorReplacer
        Implements ITextFrame2ColorReplacer

        Public Sub Replace(ByVal textRange2 As TextRange2, ByVal colorReplacementAction As IColorReplacementAction) Implements ITextFrame2ColorReplacer.Replace
            ' Going run by run lets the action see each run's own underline color rather than one
            ' merged value for mixed formatting.
            For Each run As TextRange2 In textRange2.Runs
                ReplaceInSingleRunUnderline(run, colorReplacementAction)
            Next
        End Sub

        Private Sub ReplaceInSingleRunUnderline(ByVal run As TextRange2, ByVal colorReplacementAction As IColorReplacementAction)
            Dim font As Font2 = run.Font
            Dim underlineColor As ColorFormat = font.UnderlineColor
            colorReplacementAction.ReplaceInUnderline(underlineColor)
        End Sub
    End Class
End Namespace
