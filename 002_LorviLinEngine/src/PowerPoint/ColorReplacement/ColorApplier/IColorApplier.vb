' Applies a color to a PowerPoint color format, and the factory builds such an applier from theme
' colors with brightness and a target color.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Helpers

Namespace PowerPoint.ColorReplacement.ColorApplier
    Public Interface IColorApplier
        Sub ApplyOn(colorformat As ColorFormat)
    End Interface

    Public Interface IColorApplierFactory
        Function Create(themeColors As IEnumerable(Of ThemeColorWithBrightness), color As Drawing.Color) As IColorApplier
    End Interface
End Namespace
