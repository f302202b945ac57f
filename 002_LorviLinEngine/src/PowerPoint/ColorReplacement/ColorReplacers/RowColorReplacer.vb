' Recolors a table row by passing each of its cells, in the order Row.Cells enumerates them, to
' the injected cell replacer; TableColorReplacer calls it once per row.
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class RowColorReplacer
        Implements IRowColorReplacer

        Private ReadOnly _cellColorReplacer As ICellColorReplacer

        Public Sub New(ByVal cellColorReplacer As ICellColorReplacer)
            _cellColorReplacer = cellColorReplacer
        End Sub

        Public Sub Replace(ByVal row As PPT.Row, ByVal colorReplacementAction As IColorReplacementAction) Implements IRowColorReplacer.Replace
            For Each cell As PPT.Cell In row.Cells
                _cellColorReplacer.Replace(cell, colorReplacementAction)
            Next
        End Sub
    End Class
End Namespace
