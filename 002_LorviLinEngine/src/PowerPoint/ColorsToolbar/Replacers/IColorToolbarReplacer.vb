' Replaces colors in a selection for the colors toolbar through a replacement action.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement

Namespace PowerPoint.ColorsToolbar.Replacers
    Public Interface IColorToolbarReplacer
        Sub Replace(selection As Selection, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
