Imports Microsoft.Office.Interop.Excel

Namespace ImportExcel.Source
    ''' <summary>
    ''' Which rows and columns of an exported range were hidden when it was exported, so a later
    ''' update shows and hides the same ones. Rows and columns are kept by their number on the
    ''' sheet; HiddenRange covers the hidden ones (Nothing when none was hidden).
    ''' </summary>
    Public Class InitialRangeState
        Private ReadOnly _hiddenRows As HashSet(Of Integer)
        Private ReadOnly _hiddenColumns As HashSet(Of Integer)

        Public ReadOnly Property HiddenRange As Range

        Private Sub New(hiddenRows As IEnumerable(Of Integer), hiddenColumns As IEnumerable(Of Integer), hiddenRange As Range)
            _hiddenRows = New HashSet(Of Integer)(hiddenRows)
            _hiddenColumns = New HashSet(Of Integer)(hiddenColumns)
            Me.HiddenRange = hiddenRange
        End Sub

        Public Shared Function FromFullRange(range As Range, application As Application) As InitialRangeState
            Dim hiddenRows As New List(Of Range)
            For Each row As Range In range.Rows
                If CBool(row.EntireRow.Hidden) Then hiddenRows.Add(row)
            Next
            Dim hiddenColumns As New List(Of Range)
            For Each column As Range In range.Columns
                If CBool(column.EntireColumn.Hidden) Then hiddenColumns.Add(column)
            Next
            Dim hidden As Range = Nothing
            For Each part In hiddenRows.Concat(hiddenColumns)
                hidden = If(hidden Is Nothing, part, application.Union(hidden, part))
            Next
            Return New InitialRangeState(hiddenRows.Select(Function(r) r.Row), hiddenColumns.Select(Function(c) c.Column), hidden)
        End Function

        Public Function GetHiddenRowIds(range As Range) As IEnumerable(Of Integer)
            Return range.Rows.Cast(Of Range)().Select(Function(r) r.Row).Where(Function(row) _hiddenRows.Contains(row)).ToList()
        End Function

        Public Function GetHiddenColumnIds(range As Range) As IEnumerable(Of Integer)
            Return range.Columns.Cast(Of Range)().Select(Function(c) c.Column).Where(Function(column) _hiddenColumns.Contains(column)).ToList()
        End Function
    End Class
End Namespace
