' Friend list of slide check rules, from spacing and empty placeholders to outdated library
' content, highlights and fonts.
Namespace PowerpointToolbox.SlideCheck
    Friend Enum Rule
        DoubleSpace
        PunctuationSpace
        EmptyPlaceholder
        ShapeAlignment
        LibraryShapeOutdated
        LibrarySlideOutdated
        HighlightedText
        FontStyle
    End Enum
End Namespace
