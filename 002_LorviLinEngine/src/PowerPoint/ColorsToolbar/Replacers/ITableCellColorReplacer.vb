' Replaces table-cell colors in a selection through a replacement action, for the toolbar.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ColorReplacement

Namespace PowerPoint.ColorsToolbar.Replacers
    Public Interface ITableCellColorReplacer
        Sub Replace(selection As Selection, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
