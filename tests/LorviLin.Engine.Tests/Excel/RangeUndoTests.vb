Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Undo.RangeUndo
Imports Xunit
Imports Fn = Microsoft.Office.Interop.Excel

Namespace Excel
    Public Class RangeUndoTests
        Private Shared Function NewSheet() As Fn.Worksheet
            Dim application As New Fn.Application()
            Return CType(application.Workbooks.Add().Worksheets(1), Fn.Worksheet)
        End Function

        <Fact>
        Public Sub TheFormattingSavedBeforeACycleComesBackOverTheSameRange()
            Dim sheet = NewSheet()
            Dim table = sheet.Range("B2", "C3")
            table.Interior.Color = 255.0
            table.Font.Bold = True
            table.Value = 7

            Dim undo As New UndoFormatting()
            Assert.True(undo.StoreFormatting(table, Nothing, UserRangeConfirmation.None, False))
            table.Interior.Color = 65280.0
            table.Font.Bold = False

            Assert.True(undo.CanBeRestored(sheet.Range("B2", "C3"), False))
            Assert.False(undo.CanBeRestored(sheet.Range("B2", "C4"), False))
            undo.Restore(sheet.Range("B2", "C3"), False)

            Assert.Equal(255.0, CDbl(sheet.Range("C3").Interior.Color))
            Assert.True(CBool(sheet.Range("B2").Font.Bold))
            Assert.Equal(7, CInt(sheet.Range("C2").Value))
            ' The copy is kept on a sheet the user does not see.
            Assert.Equal(Fn.XlSheetVisibility.xlSheetVeryHidden, CType(sheet.Parent, Fn.Workbook).Worksheets("LORVILIN_UndoFormatting").Visible)
        End Sub

        <Fact>
        Public Sub OnceClearedNothingIsLeftToRestore()
            Dim sheet = NewSheet()
            Dim undo As New UndoFormatting()
            Assert.True(undo.StoreFormatting(sheet.Range("A1"), Nothing, UserRangeConfirmation.None, True))
            Assert.True(undo.CanBeRestored(sheet.Range("A1"), True))
            Assert.True(undo.Clear())
            Assert.False(undo.CanBeRestored(sheet.Range("A1"), True))
            Assert.Null(undo.FormatAppliedDuringLastSave)
        End Sub
    End Class
End Namespace
