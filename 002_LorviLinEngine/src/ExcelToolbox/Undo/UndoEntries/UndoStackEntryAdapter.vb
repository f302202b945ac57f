Namespace ExcelToolbox.Undo.UndoEntries
    ''' <summary>
    ''' Puts a LorviLin entry on Excel's own undo list: Excel shows the description and, when the
    ''' user undoes, runs the add-in's undo.
    ''' </summary>
    Friend NotInheritable Class UndoStackEntryAdapter
        ''' <summary>The procedure Excel runs for the entry; the add-in answers it with UndoManager.Undo.</summary>
        Friend Const UndoProcedureName As String = "LorviLinUndo"

        Private Sub New()
        End Sub

        Public Shared Sub AddToExcel(description As String)
            ' Late bound: the Office stand-in has no OnUndo yet.
            Dim application As Object = Engine.Excel.Application
            application.OnUndo(description, UndoProcedureName)
        End Sub
    End Class
End Namespace
