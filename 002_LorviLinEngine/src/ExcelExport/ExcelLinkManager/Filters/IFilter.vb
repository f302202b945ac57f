' Declares a predicate that decides whether a link with its slide passes the filter.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.Filters
Public Interface IFilter

    Function IsValid(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean

End Interface
End Namespace
