Imports LorviLin.Engine.ExcelToolbox.Operation
Imports Xunit
Imports MsExcel = Microsoft.Office.Interop.Excel

Namespace Excel
    ''' <summary>
    ''' The modelling buttons of the Excel ribbon: operations, fast fill, LorviLin's undo and unlock.
    ''' </summary>
    Public Class ModellingJobTests
        Inherits ExcelJobs

        <Fact>
        Public Sub MultiplyScalesTheSelectedNumbersAndLeavesTheText()
            Sheet.Range("A1").Value2 = 2.5
            Sheet.Range("A2").Value2 = "text"
            Sheet.Range("A1:A2").Select()

            Engine.Excel.TryOperation(OperationType.Multiplication)

            Assert.Equal(2500.0, CDbl(Sheet.Range("A1").Value2))
            Assert.Equal("text", CStr(Sheet.Range("A2").Value2))
        End Sub

        <Fact>
        Public Sub FastFillDownFillsAsFarAsTheNeighbouringColumnGoes()
            FillColumnBFromA1ToA4()

            Assert.Equal("x", CStr(Sheet.Range("B4").Value2))
            Assert.Null(Sheet.Range("B5").Value2)
        End Sub

        <Fact>
        Public Sub UndoPutsBackTheCellsTheLastActionChanged()
            FillColumnBFromA1ToA4()

            Engine.Excel.Undo()

            Assert.Equal("x", CStr(Sheet.Range("B1").Value2))
            Assert.Null(Sheet.Range("B4").Value2)
        End Sub

        Private Sub FillColumnBFromA1ToA4()
            For row = 1 To 4
                Sheet.Cells(row, 1).Value2 = row
            Next
            Sheet.Range("B1").Value2 = "x"
            Sheet.Range("B1").Select()
            Engine.Excel.FastFillDown("Fast Fill Down")
        End Sub

        <Fact>
        Public Sub UnlockWorkbookTakesOffTheLockPutOnTheWorkbookAndItsSheets()
            Engine.Excel.LockWorkbook()

            Engine.Excel.UnlockWorkbook()

            Assert.False(Workbook.ProtectStructure)
            Assert.All(Workbook.Worksheets.Cast(Of MsExcel.Worksheet)(), Sub(worksheet) Assert.False(worksheet.ProtectContents))
        End Sub
    End Class
End Namespace
