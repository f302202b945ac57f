' View model for one filter in the tombstone pane. It exposes the IFilter, visibility, selection
' and refresh flags, a reset command alongside a reset method, the active filter, and a
' SavedFilter snapshot. It raises SelectedValuesChanged, and property change events through
' INotifyPropertyChanged.
Imports System.ComponentModel
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.LibraryV2.SavedSearches

Namespace PowerPoint.Tombstone.Pane.ViewModels.Filters
    Public Interface IFilterViewModel
        Inherits INotifyPropertyChanged
        Property IsVisible As Boolean
        ReadOnly Property FriendlyName As String
        Property Selected As Boolean
        Event SelectedValuesChanged()
        ReadOnly Property Filter As IFilter
        ReadOnly Property IsActive() As Boolean
        Property IsRefreshing() As Boolean
        ReadOnly Property ResetFilterCommand As System.Windows.Input.ICommand
        Function GetActiveFilter() As IFilter
        Sub ResetFilter()
        Function ToSavedFilter() As SavedFilter
    End Interface
End Namespace
