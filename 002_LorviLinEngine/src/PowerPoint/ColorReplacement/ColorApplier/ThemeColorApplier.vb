' Writes a theme color into a PowerPoint ColorFormat so it stays tied to the presentation's color
' scheme instead of being a bare RGB value.
Imports LorviLin.Engine.PowerPoint.Helpers
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports OfficeCore = Microsoft.Office.Core

Namespace PowerPoint.ColorReplacement.ColorApplier

    Public Class ThemeColorApplier
        Implements IColorApplier

        Private ReadOnly _themeColorWithBrightness As ThemeColorWithBrightness

        Public Sub New(ByVal themeColorWithBrightness As ThemeColorWithBrightness)
            _themeColorWithBrightness = themeColorWithBrightness
        End Sub

        Public Sub ApplyOn(ByVal colorformat As PPT.ColorFormat) Implements IColorApplier.ApplyOn
            ' RGB is set first and the theme index afterwards, so the format ends up linked to the
            ' theme color; Brightness comes last so its tint or shade applies to that theme color.
            colorformat.RGB = _themeColorWithBrightness.Ole
            colorformat.ObjectThemeColor = CType(_themeColorWithBrightness.ColorSchemeIndex, OfficeCore.MsoThemeColorIndex)
            colorformat.Brightness = _themeColorWithBrightness.Brightness
        End Sub
    End Class
End Namespace
