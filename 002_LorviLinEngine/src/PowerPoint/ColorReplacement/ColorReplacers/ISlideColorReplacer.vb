' Replaces colors in one slide through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ISlideColorReplacer
        Sub Replace(slide As Slide, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
