' Builds the link-type filter options: Chart and ChartObject share one combined option that comes
' first, and every other ExportTypes value gets an option of its own.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels
Imports LorviLin.Engine.ImportExcel

Namespace ExcelExport.ExcelLinkManager.Filters.FilterViewModelSource
Public Class LinkTypeFilterViewModelSource
    Implements IFilterViewModelSource

    Public Function GetFilters() As List(Of IFilterViewModel) Implements IFilterViewModelSource.GetFilters
        ' A single view model is built with both chart types in its array.
        Dim possibleExportTypesWithoutChartObjects As IEnumerable(Of LinkTypeFilterViewModel) = IEnumerableExtensions.Yield(New LinkTypeFilterViewModel({ExportTypes.Chart, ExportTypes.ChartObject}))

        ' These two are removed here because the combined entry already covers them.
        Dim possiblesExportTypes = [Enum].GetValues(GetType(ExportTypes)).Cast(Of ExportTypes)() _
            .Where(Function(t) t <> ExportTypes.Chart AndAlso t <> ExportTypes.ChartObject)
        Dim possibleExportTypesSelection As IEnumerable(Of LinkTypeFilterViewModel) = possiblesExportTypes.Select(Function(exportType) New LinkTypeFilterViewModel({exportType}))

        ' Union also drops duplicates by LinkTypeFilterViewModel equality; the combined entry
        ' stays first because it is the first sequence.
        Return possibleExportTypesWithoutChartObjects.Union(possibleExportTypesSelection).Cast(Of IFilterViewModel).ToList()
    End Function
End Class
End Namespace
