' Remembers a Word table so that Restore can later select it again, putting the user's selection
' back on that table.
Imports Microsoft.Office.Interop.Word

Namespace Word.ContextualMenu.ExcelLink
    Partial Public Class TableSelection
        Implements ISelection

        Private ReadOnly _table As Table

        Public Sub New(table As Table)
            _table = table
        End Sub

        Public Sub Restore() Implements ISelection.Restore
            _table.Select()
        End Sub
    End Class
End Namespace
