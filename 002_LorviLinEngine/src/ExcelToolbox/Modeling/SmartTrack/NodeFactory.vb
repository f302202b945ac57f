' Chooses the node class for each parsed formula part. Blocks become BlockNode. A precedent
' becomes an ArrayPrecedentNode when its range spans more than one cell, and a
' FormulaPrecedentNode otherwise.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class NodeFactory

        Public Shared Function CreateNode(part As FormulaPart, parent As INode) As INode
            Dim block As Block = TryCast(part, Block)
            If block IsNot Nothing Then Return New BlockNode(block, parent)

            ' Every part that is not a block must be a Precedent, because DirectCast throws on
            ' anything else.
            Dim precedent = DirectCast(part, Precedent)
            Dim range As Range = precedent.Range

            ' For example, A1:B3 counts 6 cells and becomes an array node. A single cell, a name,
            ' or a reference with no range becomes a FormulaPrecedentNode.
            If range IsNot Nothing AndAlso range.TryCount() > 1 Then Return New ArrayPrecedentNode(precedent, parent)
            Return New FormulaPrecedentNode(precedent, parent)
        End Function

    End Class

End Namespace
