Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module PptTableExtensions
        ''' <summary>Every cell of the table, row by row.</summary>
        <Extension>
        Public Function GetCells(table As Table) As List(Of Cell)
            Dim cells As New List(Of Cell)
            For row = 1 To table.Rows.Count
                For column = 1 To table.Columns.Count
                    cells.Add(table.Cell(row, column))
                Next
            Next
            Return cells
        End Function

        ''' <summary>True when every cell of the table is selected.</summary>
        <Extension>
        Public Function IsEntirelySelected(table As Table) As Boolean
            Return table.GetCells().All(Function(cell) cell.Selected)
        End Function

        ''' <summary>
        ''' Where the first selected cell is, or Nothing when none is; every cell is visited,
        ''' which is slow on large tables.
        ''' </summary>
        <Extension>
        Public Function SlowGetSelectedCellIndex(table As Table) As CellIndex
            For row = 1 To table.Rows.Count
                For column = 1 To table.Columns.Count
                    If table.Cell(row, column).Selected Then Return New CellIndex(row, column)
                Next
            Next
            Return Nothing
        End Function
    End Module

    ''' <summary>A cell's row and column in its table, both from 1.</summary>
    Public Class CellIndex
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub

        Public Function GetCellShapeIn(table As Table) As Shape
            Return table.Cell(Row, Column).Shape
        End Function
    End Class
End Namespace
