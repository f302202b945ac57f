' Color action for outlines only: a line's fore and back colors receive the applier's color, while
' the fill, font and underline steps are empty. ShapeColorReplacer calls ReplaceInOutline only
' when it obtains a line, so shapes without one stay untouched.
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports OfficeCore = Microsoft.Office.Core

Namespace PowerPoint.ColorsToolbar.Actions

    Public Class OutlineAction
        Implements IColorReplacementAction

        Private ReadOnly _colorApplier As IColorApplier

        Public Sub New(ByVal colorApplierApplier As IColorApplier)
            _colorApplier = colorApplierApplier
        End Sub

        Public Sub ReplaceInFill(ByVal fillFormat As PPT.FillFormat) Implements IColorReplacementAction.ReplaceInFill
            'do nothing
        End Sub

        Public Sub ReplaceInOutline(ByVal line As PPT.LineFormat) Implements IColorReplacementAction.ReplaceInOutline
            ' Only the line's colors change; its visibility, weight and dash style are left as
            ' they were.
            _colorApplier.ApplyOn(line.ForeColor)
            _colorApplier.ApplyOn(line.BackColor)
        End Sub

        Public Sub ReplaceInFont(ByVal font As PPT.Font) Implements IColorReplacementAction.ReplaceInFont
            'do nothing
        End Sub

        Public Sub ReplaceInUnderline(ByVal format As OfficeCore.ColorFormat) Implements IColorReplacementAction.ReplaceInUnderline
            'do nothing
        End Sub
    End Class
End Namespace
