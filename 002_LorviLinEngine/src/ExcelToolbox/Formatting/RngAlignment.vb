' Serializable range format item for alignment. It holds a horizontal alignment and indent for the
' first column, another pair for the remaining columns, and one vertical alignment for all cells.
' It can be captured from a range's first two cells, applied to each area of a range, compared
' with another item, or checked against a range's current formatting.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Formatting
    <Serializable, SerializedIn("StyleLibraryPersistence")>
    Public Class RngAlignment
        Inherits RngFormatItem

        Private ReadOnly _alignmentFirstColumns As MsExcel.XlHAlign
        Private ReadOnly _alignmentOtherColumns As MsExcel.XlHAlign
        Private ReadOnly _indentFirstColumn As Integer
        Private ReadOnly _indentOtherColumns As Integer
        Private ReadOnly _verticalAlign As MsExcel.XlVAlign

        Public ReadOnly Property AlignmentFirstColumns As MsExcel.XlHAlign
            Get
                Return _alignmentFirstColumns
            End Get
        End Property

        Public ReadOnly Property AlignmentOtherColumns As MsExcel.XlHAlign
            Get
                Return _alignmentOtherColumns
            End Get
        End Property

        Public ReadOnly Property IndentFirstColumn As Integer
            Get
                Return _indentFirstColumn
            End Get
        End Property

        Public ReadOnly Property IndentOtherColumns As Integer
            Get
                Return _indentOtherColumns
            End Get
        End Property

        Public ReadOnly Property VerticalAlign As MsExcel.XlVAlign
            Get
                Return _verticalAlign
            End Get
        End Property

        ''' <summary>
        ''' The vertical alignment defaults to centred when it is not given.
        ''' </summary>
        Public Sub New(alignFirstColumn As MsExcel.XlHAlign, alignOthers As MsExcel.XlHAlign, indentFirst As Integer, indentOthers As Integer,
                       Optional vertAlign As MsExcel.XlVAlign = MsExcel.XlVAlign.xlVAlignCenter)
            _alignmentFirstColumns = alignFirstColumn
            _alignmentOtherColumns = alignOthers
            _indentFirstColumn = indentFirst
            _indentOtherColumns = indentOthers
            _verticalAlign = vertAlign
        End Sub

        Friend Sub New(rng As MsExcel.Range)
            ' The first cell supplies the first-column settings and the vertical alignment. Cell
            ' (1,2) supplies the other-column settings. Cells indexing is relative to the range,
            ' so (1,2) is read even when the range is one column wide.
            Dim cell As MsExcel.Range = rng.Cells(1, 1)
            _alignmentFirstColumns = cell.HorizontalAlignment
            _indentFirstColumn = cell.IndentLevel
            _verticalAlign = cell.VerticalAlignment
            cell = Nothing

            cell = rng.Cells(1, 2)
            _alignmentOtherColumns = cell.HorizontalAlignment
            _indentOtherColumns = cell.IndentLevel
            cell = Nothing
        End Sub

        Friend Overrides Function IsEqualTo(align As RngFormatItem) As Boolean
            If align Is Nothing Then Return False
            If TypeOf align IsNot RngAlignment Then Return False

            ' Every field must match. For example, equal alignments with indents 1 and 2 give
            ' False. Nothing or any other RngFormatItem type also compares False.
            Dim isEqual = True
            With CType(align, RngAlignment)
                isEqual = isEqual AndAlso ._alignmentFirstColumns = Me._alignmentFirstColumns
                isEqual = isEqual AndAlso ._alignmentOtherColumns = Me._alignmentOtherColumns
                isEqual = isEqual AndAlso ._indentFirstColumn = Me._indentFirstColumn
                isEqual = isEqual AndAlso ._indentOtherColumns = Me._indentOtherColumns
                isEqual = isEqual AndAlso ._verticalAlign = Me._verticalAlign
            End With
            Return isEqual
        End Function

        Public Overrides Sub ApplyFormat(rng As MsExcel.Range)
            rng.VerticalAlignment = _verticalAlign
            ' Each area first gets the other-column settings as a whole, and then its first column
            ' is overwritten. Reversing this order would wipe the first-column alignment.
            For Each a As MsExcel.Range In rng.Areas
                With a
                    .HorizontalAlignment = _alignmentOtherColumns
                    .IndentLevel = _indentOtherColumns
                End With
                With GetFirstColumn(a)
                    .HorizontalAlignment = _alignmentFirstColumns
                    .IndentLevel = _indentFirstColumn
                End With
            Next
        End Sub

        Private Shared Function GetFirstColumn(r As MsExcel.Range) As MsExcel.Range
            Dim column As MsExcel.Range = r.Columns(1)
            ' MergeCells is DBNull when a column mixes merged and unmerged cells, so that case is
            ' treated as not merged.
            Dim col = TypeOf column.MergeCells IsNot DBNull AndAlso CBool(column.MergeCells)
            If col Then
                ' For a merged first column, Excel extends the selection to cover the whole merged
                ' areas, and that wider selection is formatted instead. This changes the user's
                ' current selection.
                column.Select()
                column = column.Application.Selection
            End If
            Return column
        End Function

        ''' <summary>
        ''' Check format of first column and first line of the other columns of the range
        ''' </summary>
        Public Overrides Function IsAlreadyAppliedToRange(rng As MsExcel.Range) As Boolean
            Dim isEqual = True
            ' Excel returns DBNull for a property that differs across the cells of a range, so
            ' mixed formatting counts as not applied.
            If TypeOf rng.VerticalAlignment Is DBNull Then Return False
            isEqual = isEqual AndAlso rng.VerticalAlignment = _verticalAlign
            For Each a As MsExcel.Range In rng.Areas
                If TypeOf a.Columns(1).HorizontalAlignment Is DBNull OrElse
                        TypeOf a.Columns(1).IndentLevel Is DBNull Then Return False
                isEqual = isEqual AndAlso a.Columns(1).HorizontalAlignment = _alignmentFirstColumns
                isEqual = isEqual AndAlso a.Columns(1).IndentLevel = _indentFirstColumn
                If a.Columns.Count > 1 Then
                    ' The other columns are checked as one block, from column 2 to the last column
                    ' across all rows of the area. A single-column area skips this check.
                    With a.Worksheet.Range(a.Cells(1, 2), a.Cells(a.Rows.Count, a.Columns.Count))
                        If TypeOf .HorizontalAlignment Is DBNull OrElse TypeOf .IndentLevel Is DBNull Then Return False
                        isEqual = isEqual AndAlso .HorizontalAlignment = _alignmentOtherColumns
                        isEqual = isEqual AndAlso .IndentLevel = _indentOtherColumns
                    End With
                End If
            Next
            Return isEqual
        End Function
    End Class
End Namespace
