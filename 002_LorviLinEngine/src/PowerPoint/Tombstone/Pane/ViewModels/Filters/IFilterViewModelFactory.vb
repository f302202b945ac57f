' Returns the IFilterViewModel for a given IFilter.
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerPoint.Tombstone.Pane.ViewModels.Filters
    Public Interface IFilterViewModelFactory
        Function CreateFilterViewModel(filter As IFilter) As IFilterViewModel
    End Interface
End Namespace
