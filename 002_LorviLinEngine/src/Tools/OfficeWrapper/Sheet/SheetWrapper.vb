' Turns a late-bound sheet object into the matching ISheet wrapper according to its runtime type.
' Any other object, including Nothing, throws ArgumentOutOfRangeException.
Namespace Tools.OfficeWrapper.Sheet
    Public Class SheetWrapper

        Public Shared Function Wrap(sheet As Object) As ISheet
            If TypeOf sheet Is Microsoft.Office.Interop.Excel.Worksheet Then
                Return New Worksheet(CType(sheet, Microsoft.Office.Interop.Excel.Worksheet))
            ElseIf TypeOf sheet Is Microsoft.Office.Interop.Excel.Chart Then
                Return New Chart(CType(sheet, Microsoft.Office.Interop.Excel.Chart))
            End If
            Throw New ArgumentOutOfRangeException(NameOf(sheet))
        End Function
    End Class
End Namespace
