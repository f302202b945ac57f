Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.UI.WPF

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
    ''' <summary>
    ''' The pane's search text and the databases' filters; applying them refreshes the results.
    ''' </summary>
    Public Class FiltersViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _pane As PaneViewModel

        Public Property SearchText As String = String.Empty

        Public Property Filters As List(Of IFilter) = New List(Of IFilter)

        Public ReadOnly Property ApplyCommand As ICommand = New ActionCommand(Sub() ApplyFilters(), True, "Tombstones search")

        Public Sub New(pane As PaneViewModel)
            _pane = pane
        End Sub

        ''' <summary>
        ''' Reads the filters once, then searches with the active ones.
        ''' </summary>
        Public Sub ApplyFilters()
            ApplyFiltersAsync().FireAndForget()
        End Sub

        Private Async Function ApplyFiltersAsync() As Task
            Try
                If Not Filters.Any() Then
                    Filters = Await TombstoneToolBox.GetOrderedFiltersAndContinueWithAsync(Function(f) f)
                    _pane.ResultsViewModel.SortVM.UpdateAvailableFilters(Filters)
                End If
                Dim activeFilters = Filters.Where(Function(f) f.FilteredValues IsNot Nothing).ToList()
                Await _pane.ResultsViewModel.SearchAsync(activeFilters, SearchText, Filters)
            Catch ex As Exception
                Log.Error("Failed to search tombstones", ex)
                _pane.MessageAreaViewModel.UpdateMessage(ex.Message, MessageType.Failure)
            End Try
        End Function
    End Class
End Namespace
