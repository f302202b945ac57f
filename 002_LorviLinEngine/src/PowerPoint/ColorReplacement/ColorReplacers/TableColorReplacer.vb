' Recolors a table by applying the action to the table background fill first, then walking its
' rows through the row replacer, which in turn reaches each cell's shape.
Imports LorviLin.Common.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class TableColorReplacer
        Implements ITableColorReplacer

        Private ReadOnly _rowColorReplacer As IRowColorReplacer

        Public Sub New(ByVal rowColorReplacer As IRowColorReplacer)
            _rowColorReplacer = rowColorReplacer
        End Sub

        Public Sub Replace(ByVal table As PPT.Table, ByVal colorReplacementAction As IColorReplacementAction) Implements ITableColorReplacer.Replace
            ' The background gets only the fill step; outline and text changes reach the table
            ' solely through its cells.
            colorReplacementAction.ReplaceInFill(table.Background.Fill)
            ReplaceInRows(table.Rows, colorReplacementAction)
        End Sub

        Private Sub ReplaceInRows(ByVal rows As PPT.Rows, ByVal colorReplacementAction As IColorReplacementAction)
            For Each row As PPT.Row In rows
                _rowColorReplacer.Replace(row, colorReplacementAction)
            Next
        End Sub
    End Class
End Namespace
