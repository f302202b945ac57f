' Offers one last-update-date filter view model for each value of the TimeInterval enum.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Helpers

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource
Public Class LastUpdateDateViewModelSource
    Implements IFilterViewModelSource

    Public Function GetFilters() As List(Of IFilterViewModel) Implements IFilterViewModelSource.GetFilters
        ' Enum.GetValues returns the values sorted by their underlying numbers, which sets the
        ' order of the options.
        Return [Enum].GetValues(GetType(TimeIntervalModule.TimeInterval)).Cast(Of TimeIntervalModule.TimeInterval)().Select(Function(timeInterval) New LastUpdateDateFilterViewModel(timeInterval)).Cast(Of IFilterViewModel).ToList()
    End Function
End Class
End Namespace
