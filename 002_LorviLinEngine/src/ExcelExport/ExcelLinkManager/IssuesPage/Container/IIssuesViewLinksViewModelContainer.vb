' Extends the links container with a flag that tells whether any issues exist.
Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container
Public Interface IIssuesViewLinksViewModelContainer
    Inherits ILinksViewModelContainer

    ReadOnly Property AnyIssues As Boolean

End Interface
End Namespace
