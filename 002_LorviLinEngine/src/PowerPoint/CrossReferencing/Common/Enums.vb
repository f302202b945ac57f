' Enums for cross-referencing: the type of object referenced, whether a hyperlink is updated or
' created, and how the reference text is formatted.
Namespace PowerPoint.CrossReferencing.Common
    Public Enum ReferencedObjectType
        Unknown
        PlainSlide
        Section
        Subsection
    End Enum

    Public Enum HyperlinkCreationMode
        Update
        Create
    End Enum

    Public Enum CrossReferenceFormatType
        Name
        SectionNumber
        SlideNumber
        Custom
    End Enum
End Namespace
