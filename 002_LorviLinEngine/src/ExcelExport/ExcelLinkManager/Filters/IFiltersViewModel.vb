' Declares the filter panel state: the active filter, the number of selected filters, and a
' FilterChanged event that carries the new filter.
Imports System.ComponentModel

Namespace ExcelExport.ExcelLinkManager.Filters
Public Interface IFiltersViewModel
    Inherits INotifyPropertyChanged

    ReadOnly Property ActiveFilter As IFilter
    ReadOnly Property NbSelectedFilters As Integer

    Sub RefreshActiveFilters()

    Event FilterChanged(newFilter As IFilter)

    Sub ClearAll()

End Interface
End Namespace
