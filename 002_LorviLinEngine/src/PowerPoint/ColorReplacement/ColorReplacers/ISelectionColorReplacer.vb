' Replaces colors in a selection through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ISelectionColorReplacer
        Sub Replace(selection As Selection, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
