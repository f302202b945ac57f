' Replaces a color in each formatting target: shape fill, outline, font, and underline. The
' underline color arrives as an Office core color format rather than a PowerPoint one.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement
    Public Interface IColorReplacementAction
        Sub ReplaceInFill(fillFormat As Microsoft.Office.Interop.PowerPoint.FillFormat)
        Sub ReplaceInOutline(line As Microsoft.Office.Interop.PowerPoint.LineFormat)
        Sub ReplaceInFont(font As Microsoft.Office.Interop.PowerPoint.Font)
        Sub ReplaceInUnderline(format As Microsoft.Office.Core.ColorFormat)
    End Interface
End Namespace
