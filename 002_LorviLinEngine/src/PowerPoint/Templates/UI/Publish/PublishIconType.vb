' Three icon kinds for the publish UI, one per document type.
Namespace PowerPoint.Templates.UI.Publish
    Public Enum PublishIconType
        PowerPoint
        Excel
        Word
    End Enum
End Namespace
