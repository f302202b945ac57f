' Shows a multi-cell precedent range as a tree node whose children are its non-empty cells. The
' cell scan reads the range's values in a single Value2 call and walks that array row by row. It
' skips ranges of more than 10000 cells and stops after 50 hits. When the limit of 50 is reached,
' a "..." node is added to the list.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class ArrayPrecedentNode
        Inherits FormulaPrecedentNode
        Const MaxNumberOfCellsToDisplay As Short = 50
        Const MaxNumberOfCellsToTreat As Integer = 10000

        ''' <summary>
        ''' The array icon is replaced by the closed-workbook icon when the precedent points into a
        ''' workbook that is not open.
        ''' </summary>
        Public Sub New(prec As Precedent, parent As INode)
            MyBase.New(prec, parent)
            _icon = Icon.Array
            If prec.IsInClosedWorkbook Then _icon = Icon.ClosedWorkbook
        End Sub

        Protected Overrides Function GetChildren() As List(Of INode)
            ' A deleted or missing range yields no children rather than an exception.
            If RangeNullOrDoesNotExists(Range) Then Return New List(Of INode)

            Dim cells As Range = Range.Cells

            ' Ranges larger than this give an empty list with no "..." marker, so very large
            ' blocks are never scanned.
            If cells.TryCount() > MaxNumberOfCellsToTreat Then Return New List(Of INode)

            ' Each non-empty cell becomes a plain RangeNode parented to this node, so expanding a
            ' cell lists the precedents of that cell's own formula.
            Dim children As List(Of INode) = GetCellsWithValue(cells).Select(Function(childRange) New RangeNode(childRange, Me)).Cast(Of INode).ToList()

            ' The scan stops once it has 50 cells, so a full list is taken to mean more may follow
            ' and gets a "..." entry.
            If children.Count = MaxNumberOfCellsToDisplay Then children.Add(New LoadMoreNode())

            Return children
        End Function

        Private Overloads Shared Function GetCellsWithValue(cells As Range) As List(Of Range)
            Dim result As New List(Of Range)
            ' Value2 of a multi-cell range comes back as a 1-based 2D array, but a scalar fails
            ' the cast and leaves val Nothing, which gives an empty result.
            Dim val As Object(,) = TryCast(cells.Value2, Object(,))

            If (IsArray(val)) Then
                For i As Integer = 1 To val.GetLength(0) Step 1
                    For j As Integer = 1 To val.GetLength(1) Step 1
                        ' Empty cells come back as Nothing, so a 3x2 block holding values only at
                        ' (1,2) and (3,1) yields exactly those two cells, in row-major order.
                        If val(i, j) IsNot Nothing Then
                            result.Add(DirectCast(cells.Cells(i, j), Range))

                            If result.Count >= MaxNumberOfCellsToDisplay Then Return result
                        End If
                    Next
                Next
            End If

            Return result
        End Function

        Protected Overrides ReadOnly Property DisplayFormula As String
            Get
                ' An array range has no formula of its own, so it shows its parent's formula, or
                ' an empty string at the root.
                If Parent IsNot Nothing Then
                    Return Parent.DisplayFormula
                Else
                    Return ""
                End If
            End Get
        End Property
    End Class

End Namespace
