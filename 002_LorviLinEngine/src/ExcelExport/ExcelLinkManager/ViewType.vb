' The three link manager views: by slide, by source, or by issue.
Namespace ExcelExport.ExcelLinkManager
Public Enum ViewType

    Slides
    Sources
    Issues

End Enum
End Namespace
