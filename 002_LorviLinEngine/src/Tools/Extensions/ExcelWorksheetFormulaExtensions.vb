Imports Microsoft.Office.Interop.Excel

Namespace Tools.Extensions
    Public Module ExcelWorksheetFormulaExtensions

        ''' <summary>
        ''' The sheet's name as it stands between quotes in a formula ('Q1''s data'!A1): quotes doubled.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function NameFormulaCompatible(worksheet As Worksheet) As String
            Return worksheet.Name.Replace("'", "''")
        End Function

        ''' <summary>
        ''' The cells from A1 to the last cell of the used range: the area that holds the sheet's data,
        ''' with row and column numbers matching those of the sheet.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function ApproximateUsedRangeWithData(worksheet As Worksheet) As Range
            Dim used As Range = worksheet.UsedRange
            Dim lastRow As Integer = used.Row + used.Rows.Count - 1
            Dim lastColumn As Integer = used.Column + used.Columns.Count - 1
            Return worksheet.Range(worksheet.Cells(1, 1), worksheet.Cells(lastRow, lastColumn))
        End Function

    End Module
End Namespace
