' Replaces colors in one table row through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface IRowColorReplacer
        Sub Replace(row As Microsoft.Office.Interop.PowerPoint.Row, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
