' Lists the kinds of slide migration operation; FooterDeleter through FontConverter take the
' implicit values 0 to 10 by position.
Namespace PowerPoint.SlideConverter.MigrationOperations
Public Enum OperationType
    FooterDeleter
    ColorFreezer
    SlideCopier
    FooterInserter
    PlaceholderFiller
    MarginConversion
    ParagraphStyleConversion
    BindingColorToTheme
    LayoutConversion
    TocRefresher
    FontConverter
    ''' <summary>
    ''' A member appended after ZalderenSlideCopier without an explicit value would get -1 and
    ''' duplicate SlideCopierNoToc's value.
    ''' </summary>
    SlideCopierNoToc = -1
    ZalderenSlideCopier = -2
End Enum
End Namespace
