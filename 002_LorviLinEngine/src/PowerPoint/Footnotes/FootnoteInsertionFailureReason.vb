' Reasons why a footnote insertion can fail.
Namespace PowerPoint.Footnotes
    Public Enum FootnoteInsertionFailureReason
        InsideFootnoteSuperscript
        SmartArtNotSupported
    End Enum
End Namespace
