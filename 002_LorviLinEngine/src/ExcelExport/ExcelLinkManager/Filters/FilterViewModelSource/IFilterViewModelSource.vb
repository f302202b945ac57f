' Declares the provider of the list of filter view models for the link manager.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource
Public Interface IFilterViewModelSource

    Function GetFilters() As List(Of IFilterViewModel)

End Interface
End Namespace
