' Turns the dependents of a range into DependentNode children, all qualified against the same root
' range.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class DependentNodeProvider

        Public Shared Function GetNodes(range As Range, rootRange As Range) As List(Of INode)
            Dim dependents = New Dependents(range)
            Dim dependentsNodes As List(Of INode) = dependents.DependentCells.Select(Function(r) New DependentNode(r, rootRange)).Cast(Of INode).ToList()

            ' A count of exactly 15 dependents is treated as a full list, so a "..." node is
            ' appended.
            If dependents.DependentCells.Count = 15 Then dependentsNodes.Add(New LoadMoreNode())
            Return dependentsNodes
        End Function
    End Class

End Namespace
