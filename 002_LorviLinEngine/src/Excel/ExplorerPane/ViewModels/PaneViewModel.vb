' Backs the explorer pane: it holds the workbook view model collection, forwards search text to
' the search service and active-sheet requests to the synchronization service, and records usage
' statistics on clicks. The constructor subscribes to every workbook and sheet already present and
' to the collection change events, so view models added later are wired the same way. Sheet events
' reporting a selection in another workbook are re-raised as the pane's own event. The search
' service signals completion through SearchFinished, which makes bindings re-read
' HasSearchResults.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModelServices
Imports LorviLin.Engine.Excel.ExplorerPane.Views
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace Excel.ExplorerPane.ViewModels
    Public Class PaneViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _synchronizationService As SynchronizationService
        Private ReadOnly _searchService As SearchService
        Private _searchText As String

        Public Sub New(synchronizationService As SynchronizationService, searchService As SearchService, workbookViewModels As ObservableCollection(Of IWorkbookViewModel))
            _synchronizationService = synchronizationService
            _searchService = searchService
            _WorkbookViewModels = workbookViewModels
            ' Assigning through the property rather than the field raises SearchText's
            ' notification and starts a search for the empty string.
            SearchText = String.Empty
            AddHandler _searchService.SearchFinished, AddressOf OnSearchFinished
            AddHandlersOnWorkbooks()
        End Sub

        Public ReadOnly Property WorkbookViewModels As ObservableCollection(Of IWorkbookViewModel)

        Public Event SheetFromAnotherWorkbookSelected()

        Public ReadOnly Property ClearSearch As ICommand
            Get
                ' Clearing assigns through the setter, so the search service is also asked to
                ' search for the empty string.
                Return New ActionCommand(Sub() SearchText = String.Empty, True, "Explorer Pane clear search")
            End Get
        End Property

        Public Property SearchText As String
            Get
                Return _searchText
            End Get
            Set(value As String)
                _searchText = value
                NotifyPropertyChanged("SearchText")
                ' The call is not awaited here; the outcome reaches the view only when
                ' SearchFinished triggers OnSearchFinished.
                _searchService.SearchAsync(SearchText)
            End Set
        End Property

        Public ReadOnly Property HasSearchResults As Boolean
            Get
                Return _searchService.HasSearchResults()
            End Get
        End Property

        Public ReadOnly Property SelectActiveSheetCommand As ICommand
            Get
                Return New ActionCommand(Sub() _synchronizationService.SelectActiveSheet(), True, "Explorer Pane select active sheet")
            End Get
        End Property

#Region "Add Handler"
        Private Sub AddHandlersOnWorkbooks()
            For Each vm As IWorkbookViewModel In WorkbookViewModels
                AddHandlersOnWorkbookAndItsSheets(vm)
            Next
            AddHandler WorkbookViewModels.CollectionChanged, AddressOf OnWorkbookCollectionChanged
        End Sub

        Private Sub AddHandlersOnWorkbookAndItsSheets(vm As IWorkbookViewModel)

            AddHandler vm.Clicked, AddressOf TrackClickOnWorkbook
            For Each vmSheet As ISheetViewModel In vm.SheetViewModels
                AddHandlerOnSheet(vmSheet)
            Next
            AddHandler vm.SheetViewModels.CollectionChanged, AddressOf OnSheetCollectionChanged
        End Sub

        ''' <summary>
        ''' Only items in NewItems are wired, which covers adds and the new side of a Replace; for
        ''' removals and resets NewItems is Nothing and nothing is done.
        ''' </summary>
        Private Sub OnWorkbookCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.NewItems Is Nothing Then
                Exit Sub
            End If
            For Each wb As IWorkbookViewModel In e.NewItems
                AddHandlersOnWorkbookAndItsSheets(wb)
            Next
        End Sub

        ''' <summary>
        ''' Serves every workbook's sheet collection; sender is not used because the sheet handlers
        ''' do not depend on the owning workbook.
        ''' </summary>
        Private Sub OnSheetCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.NewItems Is Nothing Then
                Exit Sub
            End If
            For Each wbSheet As ISheetViewModel In e.NewItems
                AddHandlerOnSheet(wbSheet)
            Next
        End Sub

        Private Sub AddHandlerOnSheet(vmSheet As ISheetViewModel)
            AddHandler vmSheet.Clicked, AddressOf TrackClickOnWorkSheet
            ' The lambda re-raises the sheet's event as the pane's parameterless
            ' SheetFromAnotherWorkbookSelected, so listeners only need to subscribe to the pane.
            AddHandler vmSheet.SheetFromAnotherWorkbookSelected, Sub() RaiseEvent SheetFromAnotherWorkbookSelected()
        End Sub

#End Region

#Region "HandlerMethods"

        Private Sub OnSearchFinished()
            NotifyPropertyChanged("HasSearchResults")
        End Sub

        Private Sub TrackClickOnWorkbook()
            Dim metadata As ExplorerPaneMetadata = CreateMetadata()
            StatsTracker.TrackSingleAction(LorviLinActions.XLSExpWorkbookClick, metadata)
        End Sub

        Private Sub TrackClickOnWorkSheet()
            Dim metadata As ExplorerPaneMetadata = CreateMetadata()
            StatsTracker.TrackSingleAction(LorviLinActions.XLSExpSheetClick, metadata)
        End Sub

        ''' <summary>
        ''' The flag records whether a search was active at click time: SearchText "abc" gives True,
        ''' and the empty string gives False. In VB a Nothing SearchText also compares equal to "",
        ''' so it gives False too.
        ''' </summary>
        Private Function CreateMetadata() As ExplorerPaneMetadata
            Dim searchAction As Boolean = (SearchText <> "")
            Return New ExplorerPaneMetadata(searchAction)
        End Function

#End Region

    End Class
End Namespace
