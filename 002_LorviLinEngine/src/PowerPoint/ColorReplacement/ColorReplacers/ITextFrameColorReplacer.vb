' Replaces colors in a PowerPoint text range through a color replacement action.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ITextFrameColorReplacer
        Sub Replace(textRange As TextRange, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
