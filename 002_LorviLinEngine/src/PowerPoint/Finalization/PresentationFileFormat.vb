' Output formats: pptx, pdf, or both.
Namespace PowerPoint.Finalization
    Public Enum PresentationFileFormat
        Pptx
        Pdf
        BothFormats
    End Enum
End Namespace
