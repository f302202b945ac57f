' Applies the fill step to the selected part of a table. With exactly one shape in the range, only
' cells whose Selected flag is set are filled; with several shapes, each whole shape's fill
' changes instead.
Imports System.Linq
Imports LorviLin.Engine.PowerPoint.ColorReplacement
Imports LorviLin.Engine.Tools.Extensions
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorsToolbar.Replacers

    Public Class TableCellColorReplacer
        Implements ITableCellColorReplacer

        Public Sub Replace(ByVal selection As PPT.Selection, ByVal colorReplacementAction As IColorReplacementAction) Implements ITableCellColorReplacer.Replace
            Dim shapeRange As PPT.ShapeRange = selection.SaferShapeRange()

            ' A single table shape means a cell-level selection, so cells that are not selected
            ' keep their fill.
            If shapeRange.Count = 1 Then
                For Each cell As PPT.Cell In shapeRange.Item(1).Table.GetCells().Where(Function(c) c.Selected)
                    colorReplacementAction.ReplaceInFill(cell.Shape.Fill)
                Next
            Else
                For Each shape As PPT.Shape In shapeRange
                    colorReplacementAction.ReplaceInFill(shape.Fill)
                Next
            End If
        End Sub
    End Class
End Namespace
