Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Excel.ExplorerPane.ModelServices
Imports LorviLin.Engine.Excel.ExplorerPane.ViewModels

Namespace Excel.ExplorerPane.ViewModelServices
    ''' <summary>
    ''' Keeps the explorer pane in step with Excel while the pane is shown: workbooks opened,
    ''' created or closed, sheets added, and the sheet the user activates.
    ''' </summary>
    Public Class SynchronizationService
        Private ReadOnly _explorerPaneService As IExplorerPaneService
        Private ReadOnly _workbooks As ObservableCollection(Of IWorkbookViewModel)
        Private WithEvents _application As Application

        Public Sub New(explorerPaneService As IExplorerPaneService, workbooks As ObservableCollection(Of IWorkbookViewModel))
            _explorerPaneService = explorerPaneService
            _workbooks = workbooks
        End Sub

        ''' <summary>Listens to Excel only while the pane is visible, and catches up when it shows again.</summary>
        Public Sub OnVisibilityChanged(visible As Boolean)
            If visible Then
                _application = Engine.Excel.Application
                Resynchronize()
                SelectActiveSheet()
            Else
                _application = Nothing
            End If
        End Sub

        ''' <summary>Selects, in the pane, the active sheet of the active workbook.</summary>
        Public Sub SelectActiveSheet()
            Dim application = If(_application, Engine.Excel.Application)
            Dim workbook = application.ActiveWorkbook
            If workbook Is Nothing Then Return
            Dim sheetName = CStr(CallByName(workbook.ActiveSheet, "Name", CallType.Get))
            Dim workbookViewModel = _workbooks.FirstOrDefault(Function(vm) vm.Name = workbook.Name)
            Dim sheetViewModel = workbookViewModel?.SheetViewModels.FirstOrDefault(Function(vm) vm.Name = sheetName)
            If sheetViewModel IsNot Nothing Then sheetViewModel.IsSelected = True
        End Sub

        ''' <summary>Drops the workbooks that were closed and adds those opened since.</summary>
        Private Sub Resynchronize()
            For Each closed In _workbooks.Where(Function(vm) vm.IsInvalid()).ToList()
                _workbooks.Remove(closed)
            Next
            For Each workbook In _explorerPaneService.GetWorkbooks()
                If _workbooks.Any(Function(vm) vm.Name = workbook.Name) Then Continue For
                _workbooks.Add(WorkbookViewModelFactory.CreateWorkbookViewModel(workbook, _workbooks))
            Next
        End Sub

        Private Sub OnWorkbookOpened(wb As Workbook) Handles _application.WorkbookOpen, _application.NewWorkbook, _application.WorkbookActivate
            Resynchronize()
            SelectActiveSheet()
        End Sub

        Private Sub OnSheetActivated(sh As Object) Handles _application.SheetActivate
            SelectActiveSheet()
        End Sub

        Private Sub OnNewSheet(wb As Workbook, sh As Object) Handles _application.WorkbookNewSheet
            _workbooks.FirstOrDefault(Function(vm) vm.Name = wb.Name)?.Refresh()
        End Sub

        Private Sub OnWorkbookClosing(wb As Workbook, ByRef cancel As Boolean) Handles _application.WorkbookBeforeClose
            If cancel Then Return
            Dim closing = _workbooks.FirstOrDefault(Function(vm) vm.Name = wb.Name)
            If closing IsNot Nothing Then _workbooks.Remove(closing)
        End Sub
    End Class
End Namespace
