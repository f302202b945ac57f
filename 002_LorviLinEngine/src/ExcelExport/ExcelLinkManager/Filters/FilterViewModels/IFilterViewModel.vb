' Declares a selectable, searchable filter entry. It raises property-change notifications, can be
' ordered through IComparable, and returns its IFilter, an id and a validity check.
Imports System.ComponentModel

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModels
Public Interface IFilterViewModel
    Inherits INotifyPropertyChanged
    Inherits IComparable

    ReadOnly Property Name As String
    Property IsSelected As Boolean
    Property IsVisible As Boolean

    Function GetFilter() As IFilter

    Function GetId() As String
    Function IsStillValid() As Boolean
    Sub UpdateVisibility(searchText As String)

End Interface
End Namespace
