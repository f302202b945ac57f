' Replaces colors in a whole table through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ITableColorReplacer
        Sub Replace(table As Microsoft.Office.Interop.PowerPoint.Table, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
