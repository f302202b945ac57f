' Replaces colors in one table cell through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ICellColorReplacer
        Sub Replace(cell As Microsoft.Office.Interop.PowerPoint.Cell, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
