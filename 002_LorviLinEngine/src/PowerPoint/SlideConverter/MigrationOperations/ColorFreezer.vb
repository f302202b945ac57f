' Turns every theme-scheme colour in slide fills, outlines, fonts and underlines into a fixed RGB
' value, so the shown colour no longer follows the theme. ColorFreezer passes the slides and a
' FreezeColor action to the injected ISlidesColorReplacer. FreezeColor's methods do the per-format
' work. Each one reads a scheme colour's resolved RGB and assigns it back, which leaves the format
' holding an explicit RGB colour. ColorFreezer runs right after BindingColorToTheme in the
' operation order.
Imports Microsoft.Office
Imports POWERPOINT = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.MigrationOperations
Public Class ColorFreezer
    Implements IMigrationOperation

    Private ReadOnly _slidesColorReplacer As ISlidesColorReplacer

    Public Sub New(slidesColorReplacer As ISlidesColorReplacer)
        _slidesColorReplacer = slidesColorReplacer
    End Sub

    Public ReadOnly Property OperationName As String = Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingColorsFonts Implements IMigrationOperation.OperationName


    Public Function ExecuteAsync(slideRange As MsPOWERPOINT.SlideRange) As Task(Of MsPOWERPOINT.SlideRange) Implements IMigrationOperation.ExecuteAsync
        _slidesColorReplacer.Replace(slideRange.ToList(), New FreezeColor())
        ' All work is synchronous; the unchanged range is returned as an already completed task.
        Return Task.FromResult(slideRange)
    End Function

    Public Class FreezeColor
        Implements IColorReplacementAction

        Public Sub ReplaceInFill(fillFormat As MsPOWERPOINT.FillFormat) Implements IColorReplacementAction.ReplaceInFill
            ReplaceColor(fillFormat.BackColor)
            ReplaceColor(fillFormat.ForeColor)
        End Sub

        Public Sub ReplaceInOutline(line As MsPOWERPOINT.LineFormat) Implements IColorReplacementAction.ReplaceInOutline
            ReplaceColor(line.BackColor)
            ReplaceColor(line.ForeColor)
        End Sub

        Public Sub ReplaceInFont(font As MsPOWERPOINT.Font) Implements IColorReplacementAction.ReplaceInFont
            ReplaceColor(font.Color)
        End Sub

        Public Sub ReplaceInUnderline(format As Core.ColorFormat) Implements IColorReplacementAction.ReplaceInUnderline
            ' Underline color is defined at paragraph level - then it can inherit something
            If format.Type <> Core.MsoColorType.msoColorTypeScheme Then Return
            ' Assigning the resolved RGB back turns the inherited scheme colour into an explicit
            ' one on this format.
            Dim currentColor = format.RGB
            format.RGB = currentColor
        End Sub

        Private Sub ReplaceColor(format As MsPOWERPOINT.ColorFormat)
            ' Colours that are not scheme-based already hold an explicit value, so they are left
            ' untouched.
            If format.Type <> Core.MsoColorType.msoColorTypeScheme Then Return
            ' The self-assignment is needed: the getter yields the colour resolved from the theme,
            ' and the setter stores it as RGB.
            format.RGB = format.RGB
        End Sub
    End Class

End Class
End Namespace
