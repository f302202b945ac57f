Namespace ExcelToolbox.Operation
    Partial Friend Class CellOperation

        ''' <summary>
        ''' Excel hands a number over as a Double (a Decimal for currency); an empty cell, text, a
        ''' date, a Boolean or an error value (an Integer) is not one.
        ''' </summary>
        Private Shared Function CellValueIsNotANumber(cell As MsExcel.Range) As Boolean
            Dim value = cell.Value
            Return Not (TypeOf value Is Double OrElse TypeOf value Is Decimal)
        End Function
    End Class
End Namespace
