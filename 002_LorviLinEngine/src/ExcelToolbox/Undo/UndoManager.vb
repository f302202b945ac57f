Imports LorviLin.Engine.ExcelToolbox.Undo.UndoEntries

Namespace ExcelToolbox.Undo
    ''' <summary>
    ''' Holds the undo entry of the LorviLin action under way (Register) until the action ends
    ''' (Commit), when an undoable entry is put on Excel's undo list; Undo then plays back the
    ''' last committed entry.
    ''' </summary>
    Friend NotInheritable Class UndoManager
        Private Shared _pendingEntry As UndoEntry
        Private Shared _lastEntry As UndoEntry

        Private Sub New()
        End Sub

        Public Shared Sub Register(entry As UndoEntry)
            _pendingEntry = entry
        End Sub

        Public Shared Sub Commit()
            Dim entry = _pendingEntry
            _pendingEntry = Nothing
            If entry Is Nothing OrElse Not entry.Undoable Then Return
            _lastEntry = entry
            entry.AddToExcel()
        End Sub

        ''' <summary>Undoes the last committed entry once; False when there is none.</summary>
        Public Shared Function Undo() As Boolean
            Dim entry = _lastEntry
            _lastEntry = Nothing
            If entry Is Nothing Then Return False
            entry.Undo()
            Return True
        End Function
    End Class
End Namespace
