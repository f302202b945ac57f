' Multiplies cells by 1000, divides them by 1000, or flips their sign. Cells that are not numbers
' or that have a time-style format are skipped. Formula cells are rewritten through
' FormulaOperation, but only when the instance was built with applyToFormulas set to True;
' otherwise they are left untouched.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Operation

    ''' <summary>
    '''     provide basic operation for cells
    ''' </summary>
    Partial Friend Class CellOperation
        ''' <summary>
        ''' Fixed at construction, so one instance always treats formulas the same way.
        ''' </summary>
        Private ReadOnly _applyToFormulas As Boolean

        Public Sub New(applyToFormulas As Boolean)
            _applyToFormulas = applyToFormulas
        End Sub

        Public Sub Multiply(cell As MsExcel.Range)
            If Not CellIsOperationsCompatible(cell) Then Exit Sub
            If CBool(cell.HasFormula) Then
                If Not _applyToFormulas Then Exit Sub
                cell.Formula = FormulaOperation.Multiply(CStr(cell.Formula))
            Else
                ' Example: a constant 2.5 becomes 2500.
                cell.Value = Convert.ToDouble(cell.Value) * 1000
            End If
        End Sub

        Public Sub Divide(cell As MsExcel.Range)
            If Not CellIsOperationsCompatible(cell) Then Exit Sub
            If CBool(cell.HasFormula) Then
                If Not _applyToFormulas Then Exit Sub
                cell.Formula = FormulaOperation.Divide(CStr(cell.Formula))
            Else
                ' Example: 2500 becomes 2.5.
                cell.Value = Convert.ToDouble(cell.Value) / 1000
            End If
        End Sub

        Public Sub ChangeSign(cell As MsExcel.Range)
            If Not CellIsOperationsCompatible(cell) Then Exit Sub
            If CBool(cell.HasFormula) Then
                If Not _applyToFormulas Then Exit Sub
                cell.Formula = FormulaOperation.ChangeSign(CStr(cell.Formula))
            Else
                ' Example: 2500 becomes -2500.
                cell.Value = Convert.ToDouble(cell.Value) * -1
            End If
        End Sub

        Private Shared Function CellIsOperationsCompatible(cell As MsExcel.Range) As Boolean
            ' The OrElse means the format check is skipped once the value test already rejects the
            ' cell.
            If CellValueIsNotANumber(cell) OrElse CellHasTimeFormat(cell) Then
                Return False
            End If
            Return True
        End Function

        Private Shared Function CellHasTimeFormat(cell As MsExcel.Range) As Boolean
            Dim t As String = CStr(cell.NumberFormat)
            ' Any colon in the number format counts as time, so formats like "hh:mm" or
            ' "[h]:mm:ss" block all three operations.
            Return t.Contains(":")
        End Function
    End Class
End Namespace
