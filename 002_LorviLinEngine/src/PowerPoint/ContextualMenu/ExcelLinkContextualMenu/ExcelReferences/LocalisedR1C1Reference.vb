' Turns an R1C1 address written with the workbook's localized row and column letters into one
' written with R and C. It learns those letters from the local R1C1 address of cell (1, 1) and
' replaces them with a regular expression.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ExcelReferences
Public Structure LocalisedR1C1Reference
    Public ReadOnly Value As String

    Public Sub New(value As String)
        Me.Value = value
    End Sub

    Public Function Unlocalize(worksheet As MsExcel.Worksheet) As R1C1Reference
        Dim cell As MsExcel.Range = CType(worksheet.Cells.Item(1, 1), MsExcel.Range)
        Dim r1C1NameForOneTwo As String = cell.AddressLocal(ReferenceStyle:=MsExcel.XlReferenceStyle.xlR1C1)
        ' Splitting the local address of cell (1, 1) on "1" yields the row letter, the column
        ' letter and an empty tail. Take(2) keeps the two letters, so "X1Y1" gives "X" and "Y".
        Dim cellLetterRowLetter As List(Of String) = r1C1NameForOneTwo.Split("1"c).Take(2).ToList()
        Dim rowLetter = cellLetterRowLetter.First()
        Dim colLetter = cellLetterRowLetter.Last()

        Dim letterRegex As Regex = New Regex($"[{rowLetter}{colLetter}]")

        ' Each match equal to the row letter becomes R and any other match becomes C, so with
        ' letters X and Y, "X3Y2" becomes "R3C2".
        Return New R1C1Reference(letterRegex.Replace(Me.Value,
                                                     Function(m As Match) If((m.Value = rowLetter), "R", "C")))
    End Function
End Structure
End Namespace
