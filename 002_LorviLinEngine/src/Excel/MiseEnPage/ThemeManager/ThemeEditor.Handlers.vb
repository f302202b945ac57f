Namespace Excel.MiseEnPage.ThemeManager
    Partial Friend Class ThemeEditor

        ''' <summary>
        ''' While a theme workbook is edited, its saves and its closing are followed, as are the
        ''' renames and deletions of themes in the style library.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler _application.WorkbookBeforeSave, AddressOf OnWorkbookBeforeSave
            AddHandler _application.WorkbookAfterSave, AddressOf OnWorkbookAfterSave
            AddHandler _application.WorkbookBeforeClose, AddressOf OnWorkbookClosed
            AddHandler _styleLibrary.ThemeIndexUpdated, AddressOf OnThemeIndexUpdated
            AddHandler _styleLibrary.ThemeBeforeDeleted, AddressOf OnThemeBeforeDeleted
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler _application.WorkbookBeforeSave, AddressOf OnWorkbookBeforeSave
            RemoveHandler _application.WorkbookAfterSave, AddressOf OnWorkbookAfterSave
            RemoveHandler _application.WorkbookBeforeClose, AddressOf OnWorkbookClosed
            RemoveHandler _styleLibrary.ThemeIndexUpdated, AddressOf OnThemeIndexUpdated
            RemoveHandler _styleLibrary.ThemeBeforeDeleted, AddressOf OnThemeBeforeDeleted
        End Sub
    End Class
End Namespace
