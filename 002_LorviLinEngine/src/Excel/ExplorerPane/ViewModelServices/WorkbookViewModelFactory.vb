' Builds the explorer pane's workbook and sheet view models from the workbooks the explorer pane
' service reports. Every workbook view model receives the shared workbook collection and its own
' sheet collection. That sheet collection is filled only after the workbook view model exists, so
' each sheet view model can take it as its parent.
Imports System.Collections.ObjectModel
Imports LorviLin.Engine.Excel.ExplorerPane.ModelServices
Imports LorviLin.Engine.Excel.ExplorerPane.Models
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModels
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet

Namespace Excel.ExplorerPane.ViewModelServices
    ''' <summary>
    ''' A service creating <see cref="IWorkbookViewModel"/>.
    ''' </summary>
    Public Class WorkbookViewModelFactory

        Private ReadOnly _explorerPaneService As IExplorerPaneService

        Public Sub New(explorerPaneService As IExplorerPaneService)
            _explorerPaneService = explorerPaneService
        End Sub

        Public Function CreateViewModels() As ObservableCollection(Of IWorkbookViewModel)
            Dim workbookViewModels As New ObservableCollection(Of IWorkbookViewModel)
            Dim workbooks As IEnumerable(Of IExplorerPaneWorkbook) = _explorerPaneService.GetWorkbooks()
            For Each wb As IExplorerPaneWorkbook In workbooks
                workbookViewModels.Add(CreateWorkbookViewModel(wb, workbookViewModels))
            Next

            Return workbookViewModels
        End Function

        ''' <summary>
        ''' Does not add the result to workbookViewModels; the caller does that, as CreateViewModels
        ''' shows. Very hidden sheets are skipped, while hidden and visible sheets are kept.
        ''' </summary>
        Public Shared Function CreateWorkbookViewModel(wb As IExplorerPaneWorkbook, workbookViewModels As ObservableCollection(Of IWorkbookViewModel)) As WorkbookViewModel
            Dim collectionSheetViewModel As New ObservableCollection(Of ISheetViewModel)
            Dim workbookVm As New WorkbookViewModel(wb, workbookViewModels, collectionSheetViewModel)
            For Each sheet As ISheet In wb.Sheets.Where(Function(s) Not s.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVeryHidden)
                Dim sheetVm As ISheetViewModel = New SheetViewModel(sheet, workbookVm)
                collectionSheetViewModel.Add(sheetVm)
            Next
            Return workbookVm
        End Function

    End Class
End Namespace
