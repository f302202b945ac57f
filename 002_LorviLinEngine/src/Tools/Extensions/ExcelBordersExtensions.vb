' Extends an Excel Borders collection with one call that removes every line it can hold. The call
' sets the line style to none on eight border indexes: both diagonals, the four outer edges, and
' the inside vertical and horizontal lines.
Imports LorviLin.Common.Enums

Namespace Tools.Extensions
Friend Module ExcelBordersExtensions

    ''' <summary>
    ''' Clear borders of all sides and borders of insides
    ''' </summary>
    ''' <param name="borders">Borders</param>
    <System.Runtime.CompilerServices.Extension()>
    Friend Sub ClearAll(borders As Microsoft.Office.Interop.Excel.Borders)
        ' Each index is set separately through the collection's indexer. Each assignment touches
        ' only its own border, so the order of the eight lines has no effect.
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
        borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
    End Sub

End Module
End Namespace
