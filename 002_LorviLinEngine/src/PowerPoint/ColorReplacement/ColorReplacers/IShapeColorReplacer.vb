' Replaces colors in one shape through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface IShapeColorReplacer
        Sub Replace(shape As Shape, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
