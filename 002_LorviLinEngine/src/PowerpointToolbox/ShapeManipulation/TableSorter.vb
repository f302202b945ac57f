' Sorts the rows of a selected PowerPoint table by the text of one column, switching to descending
' order when the rows are already ascending. The public entry point checks that the selection is a
' table and picks the range: the selected cells when they cover less than the whole table,
' otherwise every row below the first. The private overload reads the cell texts into row arrays,
' orders them with a comparer that puts blank cells last, and writes them back to the same cells.
Imports Microsoft.Office.Interop.PowerPoint

Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.ShapeManipulation
Class TableSorter


    ''' <summary>
    ''' Throws an ErrorMessageException with the table-required message when the selection is not
    ''' shapes or its first shape is not a table.
    ''' </summary>
    Friend Shared Sub SortAscending(sel As Selection)
        If sel.Type <> PpSelectionType.ppSelectionShapes Then Throw New Common.Exceptions.ErrorMessageException(Language.Messages.PowerPoint.ShapeManipulation.TableSorter.TableMustBeSelected)

        Dim curTableShape As Shape = sel.ShapeRange(1)

        If curTableShape.IsTable Then
            Dim selectedSubTable = SubTable.FromSelectedCells(sel.ShapeRange(1).Table)

            ' When no cells are selected, or the selection spans the whole table, the default
            ' range is used so that the first row stays in place as a header.
            If selectedSubTable IsNot Nothing AndAlso (selectedSubTable.NbColumns <> curTableShape.Table.Columns.Count OrElse selectedSubTable.NbLines <> curTableShape.Table.Rows.Count) Then
                Call SortAscending(selectedSubTable)
            Else
                Call SortAscending(New SubTable(sel.ShapeRange(1).Table, 2, 1, curTableShape.Table.Rows.Count - 1, curTableShape.Table.Columns.Count))
            End If
        Else
            Throw New Common.Exceptions.ErrorMessageException(Language.Messages.PowerPoint.ShapeManipulation.TableSorter.TableMustBeSelected)
        End If

        curTableShape = Nothing

    End Sub

    Private Shared ReadOnly TableComparer As New StringComparerEmptyLast()

    ''' <summary>
    ''' Orders blank or whitespace-only strings after all others and treats two blanks as equal;
    ''' other strings compare by current culture, ignoring case. For example, "b", "", "A" sorts as
    ''' "A", "b", "".
    ''' </summary>
    Private Class StringComparerEmptyLast
            Implements IComparer(Of String)

            Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
                If String.IsNullOrWhiteSpace(x) OrElse String.IsNullOrWhiteSpace(y) Then
                    If String.IsNullOrWhiteSpace(x) AndAlso String.IsNullOrWhiteSpace(y) Then Return 0
                    If String.IsNullOrWhiteSpace(x) Then Return 1
                    Return -1
                End If

                Return StringComparer.CurrentCultureIgnoreCase.Compare(x, y)
            End Function
        End Class

    Private Shared Sub SortAscending(t As SubTable)

        Dim lineIndex As Integer
        Dim col As Integer
        ' Each entry holds the texts of every table column in one row of the range, not only the
        ' selected columns, so whole rows move together.
        Dim values(t.NbLines - 1)() As String

        For lineIndex = 0 To t.NbLines - 1
            Dim colValues = New List(Of String)

            For col = 0 To t.t.Columns.Count - 1
                colValues.Add(t.t.Cell(t.StartLine + lineIndex, col + 1).Shape.TextFrame.TextRange.Text)
            Next

            values(lineIndex) = colValues.ToArray()
        Next

        ' The key is the range's first column; StartColumn is 1-based, so it is shifted down by
        ' one to index the 0-based row array.
        Dim sortedArray As String()() = values.OrderBy(Function(line As String()) line(t.StartColumn - 1), TableComparer).ToArray()

        ' OrderBy keeps the same row array objects, so this reference comparison is true exactly
        ' when the ascending order matches the current one. In that case the rows are sorted
        ' descending, where the reversed comparer puts blanks first.
        If sortedArray.SequenceEqual(values) Then
            sortedArray = values.OrderByDescending(Function(line As String()) line(t.StartColumn - 1), TableComparer).ToArray()
        End If

        For lineIndex = 0 To t.NbLines - 1
            For col = 0 To t.t.Columns.Count - 1
                t.t.Cell(t.StartLine + lineIndex, col + 1).Shape.TextFrame.TextRange.Text = sortedArray(lineIndex)(col)
            Next
        Next

    End Sub

End Class
End Namespace
