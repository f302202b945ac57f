Imports Microsoft.Office.Interop

''' <summary>
''' A class to handle a true rectangular subset of a table's cells, that are selected
''' </summary>
Public Class SubTable
    ''' <summary>
    ''' Rows and columns are 1-based, matching PowerPoint's Cell(row, column).
    ''' </summary>
    Public ReadOnly t As Microsoft.Office.Interop.PowerPoint.Table         'Table
    Public ReadOnly StartLine As Integer          'first line
    Public ReadOnly StartColumn As Integer         'first column
    Public ReadOnly NbLines As Integer            'number of lines
    Public ReadOnly NbColumns As Integer           'number of columns

    ''' <summary>
    ''' SubTable constructor
    ''' </summary>
    ''' <param name="tab">parent Table</param>
    ''' <param name="firstL">first line of subtable</param>
    ''' <param name="firstC">first Column of subtable</param>
    ''' <param name="nbL">number of lines</param>
    ''' <param name="nbC">number of columns</param>
    Public Sub New(tab As Microsoft.Office.Interop.PowerPoint.Table, firstL As Integer, firstC As Integer, nbL As Integer, nbC As Integer)
        StartLine = firstL
        StartColumn = firstC
        NbLines = nbL
        NbColumns = nbC
        t = tab
    End Sub
    ''' <summary>
    ''' Detects the given table's selected cells, and returns a SubTable corresponding
    ''' If cells are not selected in a True Rectangle, returns a subTable containing the first block of contagious selected cells...
    ''' </summary>
    ''' <param name="t">The PowerPoint Table</param>
    ''' <returns>SubTable</returns>
    Public Shared Function FromSelectedCells(t As Microsoft.Office.Interop.PowerPoint.Table) As SubTable
        ' first we get the biggest rectangle containing all selected cells
        Dim firstL As Integer       ' first line
        Dim firstC As Integer       ' first column
        Dim nbLines As Integer      ' number of lines
        Dim nbColumns As Integer    ' number of columns
        Dim i As Integer
        Dim j As Integer
        Dim ret As SubTable

        ' Scans row by row from left to right, so the first selected cell found is the
        ' top-left corner. firstC stays 0 when nothing is selected, which cannot clash with a
        ' real column because columns start at 1.
        For i = 1 To t.Rows.Count
            For j = 1 To t.Columns.Count
                If t.Cell(i, j).Selected Then
                    firstC = j
                    firstL = i
                    Exit For
                End If
            Next j
            If firstC <> 0 Then Exit For 'exit loop is first selected cell is found
        Next i
        'no cell selected ? return nothing
        If firstC = 0 Then
            ' Callers must handle Nothing when no cell is selected.
            ret = Nothing
        Else
            ' These defaults assume the block runs to the last column and row, and the loops
            ' below shorten it at the first unselected cell. For example, with 5 columns and
            ' the first selected cell in column 2, nbColumns starts at 4.
            nbColumns = t.Columns.Count - firstC + 1
            nbLines = t.Rows.Count - firstL + 1
            'get the depth
            For i = firstL + 1 To t.Rows.Count
                ' Depth is measured only down the first column and width only along the first
                ' row, so cells inside the rectangle are not checked. For example, if the
                ' block starts at (2,3) and cell (4,3) is not selected, nbLines = 2.
                If Not t.Cell(i, firstC).Selected Then
                    nbLines = i - firstL
                    Exit For
                End If
            Next i
            'get the length
            For j = firstC + 1 To t.Columns.Count
                If Not t.Cell(firstL, j).Selected Then
                    nbColumns = j - firstC
                    Exit For
                End If
            Next j
            ret = New SubTable(t, firstL, firstC, nbLines, nbColumns)
        End If
        Return ret
    End Function
End Class
