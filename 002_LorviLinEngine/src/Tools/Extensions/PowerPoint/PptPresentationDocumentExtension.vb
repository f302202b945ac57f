' Reads the twelve color slots of the theme attached to the presentation part of an Open XML
' package and returns them keyed by slot name. Each value comes from the slot's hexadecimal RGB
' child through the GetColor extension, which turns a missing child into an empty Color.
Imports DocumentFormat.OpenXml.Packaging

Namespace Tools.Extensions.PowerPoint
    Public Module PptPresentationDocumentExtension

        ''' <summary>
        ''' Gets the colors of the presentation theme, by the name of their theme slot.
        ''' </summary>
        ''' <param name="doc">The presentation document.</param>
        ''' <returns>The theme colors.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetColorScheme(doc As PresentationDocument) As Dictionary(Of String, Color)
            ' Keys are the DrawingML element local names, such as accent1, dk1, lt2, hlink and
            ' folHlink, so they are distinct and the initializer never meets a duplicate key. A
            ' slot defined by a system color rather than an RGB value has no RgbColorModelHex, so
            ' its entry holds an empty Color instead of the color shown on screen. Nothing is
            ' caught here: a package without a theme part or color scheme, or a scheme missing a
            ' slot element, raises a NullReferenceException to the caller.
            Return New Dictionary(Of String, Color) From {
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent1Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent1Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent2Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent2Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent3Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent3Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent4Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent4Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent5Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent5Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent6Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Accent6Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Dark1Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Dark1Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Dark2Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Dark2Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Light1Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Light1Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Light2Color.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Light2Color.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Hyperlink.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.Hyperlink.RgbColorModelHex.GetColor()},
                {doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.FollowedHyperlinkColor.LocalName, doc.PresentationPart.ThemePart.Theme.ThemeElements.ColorScheme.FollowedHyperlinkColor.RgbColorModelHex.GetColor()}
            }
        End Function

    End Module
End Namespace
