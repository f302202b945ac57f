' Replaces colors in an Office core TextRange2 through a color replacement action, unlike the
' PowerPoint TextRange variant.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers
    Public Interface ITextFrame2ColorReplacer
        Sub Replace(textRange2 As Microsoft.Office.Core.TextRange2, colorReplacementAction As IColorReplacementAction)
    End Interface
End Namespace
