' Recolors one table cell by handing its underlying Shape to the shape replacer, so a cell's fill
' and text go through the same steps as any ordinary shape.
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Public Class CellColorReplacer
        Implements ICellColorReplacer

        Private ReadOnly _shapeColorReplacer As IShapeColorReplacer

        Public Sub New(ByVal shapeColorReplacer As IShapeColorReplacer)
            _shapeColorReplacer = shapeColorReplacer
        End Sub

        Public Sub Replace(ByVal cell As PPT.Cell, ByVal colorReplacementAction As IColorReplacementAction) Implements ICellColorReplacer.Replace
            _shapeColorReplacer.Replace(cell.Shape, colorReplacementAction)
        End Sub
    End Class
End Namespace
