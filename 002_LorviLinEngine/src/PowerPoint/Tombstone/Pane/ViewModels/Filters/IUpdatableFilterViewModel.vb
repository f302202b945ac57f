' A filter view model whose possible values can be refreshed from another IFilter.
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerPoint.Tombstone.Pane.ViewModels.Filters
    Public Interface IUpdatableFilterViewModel
        Inherits IFilterViewModel

        Sub UpdatePossibleValues(aFilter As IFilter)
    End Interface
End Namespace
