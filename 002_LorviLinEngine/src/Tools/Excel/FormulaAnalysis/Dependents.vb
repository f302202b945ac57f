Imports Microsoft.Office.Interop.Excel

Namespace Tools.Excel.FormulaAnalysis
    ''' <summary>
    ''' The cells whose formula refers to a range, found in every worksheet of the open workbooks
    ''' by reading each formula's precedents. The search stops once MaxCount cells are found.
    ''' </summary>
    Public Class Dependents
        Public Const MaxCount As Integer = 15

        Public ReadOnly Property DependentCells As New List(Of Range)

        Public Sub New(range As Range)
            For Each workbook As Workbook In range.Application.Workbooks
                For Each sheet As Worksheet In workbook.Worksheets
                    For Each cell As Range In GetFormulaCells(sheet)
                        If RefersTo(cell, range) Then DependentCells.Add(cell)
                        If DependentCells.Count = MaxCount Then Return
                    Next
                Next
            Next
        End Sub

        Private Shared Function GetFormulaCells(sheet As Worksheet) As IEnumerable(Of Range)
            Try
                Return sheet.UsedRange.SpecialCells(XlCellType.xlCellTypeFormulas).Cells.Cast(Of Range)()
            Catch ex As Runtime.InteropServices.COMException
                ' SpecialCells throws when the sheet holds no formula.
                Return Enumerable.Empty(Of Range)()
            End Try
        End Function

        Private Shared Function RefersTo(cell As Range, range As Range) As Boolean
            Return New FormulaAnalysis(cell).Precedents.Any(Function(precedent) precedent.Range IsNot Nothing AndAlso
                                                                                IsSameSheet(precedent.Range.Worksheet, range.Worksheet) AndAlso
                                                                                range.Application.Intersect(precedent.Range, range) IsNot Nothing)
        End Function

        ''' <summary>
        ''' Compared by names, as Intersect throws for ranges of two different sheets.
        ''' </summary>
        Private Shared Function IsSameSheet(sheet As Worksheet, otherSheet As Worksheet) As Boolean
            Return sheet.Name = otherSheet.Name AndAlso CType(sheet.Parent, Workbook).Name = CType(otherSheet.Parent, Workbook).Name
        End Function
    End Class
End Namespace
