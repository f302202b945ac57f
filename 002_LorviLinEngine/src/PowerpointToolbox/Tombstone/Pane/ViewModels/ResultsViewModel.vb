Imports System.Collections.ObjectModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
    ''' <summary>
    ''' The tombstones found, in the order of the sort view.
    ''' </summary>
    Public Class ResultsViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _pane As PaneViewModel
        Private _activeFilters As New List(Of IFilter)
        Private _searchText As String = String.Empty
        Private _filters As New List(Of IFilter)

        Public ReadOnly Property Results As New ObservableCollection(Of TombstoneViewModel)

        Public ReadOnly Property SortVM As SortingViewModel

        Public Sub New(pane As PaneViewModel)
            _pane = pane
            SortVM = New SortingViewModel(New List(Of IFilter), Sub() SearchAsync(_activeFilters, _searchText, _filters).FireAndForget()) With {
                .CountSelected = Function() Results.Where(Function(r) r.IsSelected).Count()}
        End Sub

        Public Async Function SearchAsync(activeFilters As List(Of IFilter), searchText As String, filters As List(Of IFilter)) As Task
            _activeFilters = activeFilters
            _searchText = searchText
            _filters = filters
            Dim previews = Await TombstoneServiceProvider.Instance.ContentProviderService.SearchAndFilterGetPreviewsAsync(
                activeFilters, searchText, Nothing, SortVM.SelectedFilter?.Filter, SortVM.IsAscending)
            Results.Clear()
            For Each preview In previews
                Results.Add(New TombstoneViewModel(preview, _pane, filters, Nothing))
            Next
            SortVM.UpdateCount()
        End Function

        ''' <summary>
        ''' Drops an entry that is no longer in its database.
        ''' </summary>
        Public Sub RemoveOutdatedResult(result As TombstoneViewModel)
            Results.Remove(result)
            SortVM.UpdateCount()
        End Sub
    End Class
End Namespace
