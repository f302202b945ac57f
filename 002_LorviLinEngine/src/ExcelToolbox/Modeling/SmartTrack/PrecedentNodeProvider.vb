' Turns a cell's formula, or a given formula text on a worksheet, into child nodes for the
' SmartTrack tree. FormulaAnalysis supplies blocks and precedents. Blocks that contain no
' precedent are dropped, and each remaining block is flagged when it contains a precedent in a
' closed workbook. Precedents that lie inside a kept block are removed, and the remaining parts
' are ordered by their position in the formula before NodeFactory wraps each one under the parent.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis

Namespace ExcelToolbox.Modeling.SmartTrack
    Public Class PrecedentNodeProvider

        Public Shared Function GetNodes(singleCell As Microsoft.Office.Interop.Excel.Range, parent As INode) As List(Of INode)
            ' A cell without a formula has no precedents, so it yields an empty list.
            If Not CBool(singleCell.HasFormula) Then Return New List(Of INode)
            Dim formulaInfo = New Tools.Excel.FormulaAnalysis.FormulaAnalysis(singleCell)
            Return MergeBlocksAndPrecedents(formulaInfo, parent)
        End Function

        Public Shared Function GetNodes(formulaLocal As String, formula As String, worksheet As Microsoft.Office.Interop.Excel.Worksheet,
                                        parent As INode) As List(Of INode)
            Dim formulaInfo As New Tools.Excel.FormulaAnalysis.FormulaAnalysis(formulaLocal, formula, worksheet)
            Return MergeBlocksAndPrecedents(formulaInfo, parent)
        End Function

        Public Shared Function MergeBlockAndPrecedents(blocks As List(Of Block),
                                                       precedents As List(Of Precedent)) As IEnumerable(Of FormulaPart)
            blocks = FilterBlocksWithoutPrecedents(blocks, precedents)
            ' This sets a flag on the Block objects themselves, which are shared with the caller's
            ' list.
            MarkBlocksContainingAnEmptyWorkbook(blocks, precedents)
            precedents = PrecedentsNotWrappedByABlock(blocks, precedents).ToList()
            Dim formulaParts = New List(Of FormulaPart)
            formulaParts.AddRange(blocks)
            formulaParts.AddRange(precedents)
            ' Example: blocks B1 at position 0 containing P1, and B2 containing nothing;
            ' precedents P1 at 2 and P2 at 10. The result is [B1, P2], with B1 flagged if P1 is in
            ' a closed workbook. OrderBy is stable, so at equal positions blocks stay ahead of
            ' precedents.
            Return formulaParts.OrderBy(Function(ByVal part As FormulaPart) As Integer
                                            Return part.PositionInFomula
                                        End Function)
        End Function


        Private Shared Sub MarkBlocksContainingAnEmptyWorkbook(
            ByVal blocks As List(Of Block),
            ByVal precedents As List(Of Precedent))

            For Each currentBlock In blocks
                Dim b = currentBlock
                currentBlock.IsInClosedWorkBook = precedents.Any(Function(p) p.IsInClosedWorkbook AndAlso b.Contains(p))
            Next
        End Sub

        Private Shared Function FilterBlocksWithoutPrecedents(ByVal blocks As List(Of Block), precedents As List(Of Precedent)) As List(Of Block)
            Return blocks.Where(Function(blk) precedents.Any(Function(prec) blk.Contains(prec))).ToList()
        End Function

        Private Shared Function MergeBlocksAndPrecedents(formulaInfo As Tools.Excel.FormulaAnalysis.FormulaAnalysis, parent As INode) As List(Of INode)
            Return MergeBlockAndPrecedents(formulaInfo.Blocks, formulaInfo.Precedents).ToList().
                Select(Function(ByVal part As FormulaPart) NodeFactory.CreateNode(part, parent)).ToList()
        End Function

        Private Shared Function PrecedentsNotWrappedByABlock(blocks as IEnumerable(Of Block), precedents as IEnumerable(Of Precedent)) as IEnumerable(Of Precedent)
            Return precedents.Where(Function (byval prec) not blocks.Any(Function(byval blk) blk.Contains(prec)))
        End Function

    End Class
End Namespace
