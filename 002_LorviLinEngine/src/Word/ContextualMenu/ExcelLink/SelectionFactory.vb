Imports Microsoft.Office.Interop.Word

Namespace Word.ContextualMenu.ExcelLink
    ''' <summary>
    ''' Captures the selection before a paste, so that it can be put back before the pasted copy is
    ''' replaced by a link: the selected picture, the selected table, or else the selected range
    ''' (the cursor, most often).
    ''' </summary>
    Public Class SelectionFactory
        Public Function Create(selection As Selection) As ISelection
            If selection.Type = WdSelectionType.wdSelectionInlineShape AndAlso selection.InlineShapes.Count > 0 Then
                Return New InlineShapeSelection(selection.InlineShapes(1))
            End If
            If selection.Tables.Count > 0 Then
                Dim table = selection.Tables(1)
                If selection.Start <= table.Range.Start AndAlso selection.End >= table.Range.End Then Return New TableSelection(table)
            End If
            Return New RangeSelection(selection.Range.Duplicate)
        End Function

        Private Class RangeSelection
            Implements ISelection

            Private ReadOnly _range As Range

            Public Sub New(range As Range)
                _range = range
            End Sub

            Public Sub Restore() Implements ISelection.Restore
                _range.Select()
            End Sub
        End Class
    End Class
End Namespace
