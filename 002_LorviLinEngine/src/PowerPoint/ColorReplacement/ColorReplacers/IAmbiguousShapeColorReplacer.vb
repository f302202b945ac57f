' Tries to replace colors in a shape through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface IAmbiguousShapeColorReplacer
        Sub TryReplace(shape As Shape, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
