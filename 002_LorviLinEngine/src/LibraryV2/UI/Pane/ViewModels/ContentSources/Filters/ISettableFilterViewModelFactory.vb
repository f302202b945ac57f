' Creates a settable filter view model from a content repository filter.
Imports LorviLin.ContentRepository.FilteringModel

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Interface ISettableFilterViewModelFactory
        Function CreateFilterViewModel(filter As IFilter) As ISettableFilterViewModel
    End Interface
End Namespace
