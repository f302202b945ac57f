' Color action for fills only. A fill becomes an opaque solid fill with the applier's color on
' both its fore and back colors, while the outline, font and underline steps do nothing, so the
' replacer tree changes only fills.
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports OfficeCore = Microsoft.Office.Core

Namespace PowerPoint.ColorsToolbar.Actions

    Public Class FillAction
        Implements IColorReplacementAction

        Private ReadOnly _colorApplier As IColorApplier

        Public Sub New(ByVal colorApplierApplier As IColorApplier)
            _colorApplier = colorApplierApplier
        End Sub

        Public Sub ReplaceInFill(ByVal fillFormat As PPT.FillFormat) Implements IColorReplacementAction.ReplaceInFill
            ' Solid() runs first so gradient or pattern fills are replaced, and a Transparency of
            ' 0 makes the new color fully opaque.
            fillFormat.Solid()
            fillFormat.Transparency = 0
            _colorApplier.ApplyOn(fillFormat.ForeColor)
            ' BackColor is set as well, so fore and back carry the same color.
            _colorApplier.ApplyOn(fillFormat.BackColor)
        End Sub

        Public Sub ReplaceInOutline(ByVal line As PPT.LineFormat) Implements IColorReplacementAction.ReplaceInOutline
            'do nothing
        End Sub

        Public Sub ReplaceInFont(ByVal font As PPT.Font) Implements IColorReplacementAction.ReplaceInFont
            'do nothing
        End Sub

        Public Sub ReplaceInUnderline(ByVal format As OfficeCore.ColorFormat) Implements IColorReplacementAction.ReplaceInUnderline
            'do nothing
        End Sub
    End Class
End Namespace
