Namespace ImportExcel.DirtyIndicator
    Partial Public Class ExcelIndicatorHandler(Of TFactory As {IExcelIndicatorFactory, New})

        ''' <summary>Leaving the sheet takes its indicator off.</summary>
        Private Shared Sub HookForCurrentSheet()
            RemoveHooksForCurrentSheet()
            AddHandler Application.SheetDeactivate, AddressOf TryHideInSheet
        End Sub

        ''' <summary>Printing, saving or closing a workbook takes the indicator off first.</summary>
        Private Shared Sub HookForWorkbook()
            RemoveHooksForWorkbook()
            AddHandler Application.WorkbookBeforePrint, AddressOf TryHideBeforePrint
            AddHandler Application.WorkbookBeforeSave, AddressOf HideBeforeSave
            AddHandler Application.WorkbookBeforeClose, AddressOf TryHideBeforeClose
        End Sub

        Private Shared Sub RemoveHooksForCurrentSheet()
            RemoveHandler Application.SheetDeactivate, AddressOf TryHideInSheet
        End Sub

        Private Shared Sub RemoveHooksForWorkbook()
            RemoveHandler Application.WorkbookBeforePrint, AddressOf TryHideBeforePrint
            RemoveHandler Application.WorkbookBeforeSave, AddressOf HideBeforeSave
            RemoveHandler Application.WorkbookBeforeClose, AddressOf TryHideBeforeClose
        End Sub
    End Class
End Namespace
