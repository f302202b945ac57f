Imports LorviLin.Engine.ImportExcel.Source
Imports Xunit
Imports Fn = Microsoft.Office.Interop.Excel

Namespace Excel
    Public Class InitialRangeStateTests
        <Fact>
        Public Sub TheRowsAndColumnsHiddenAtExportAreFoundAgainInTheUpdatedRange()
            Dim application As New Fn.Application()
            Dim sheet = CType(application.Workbooks.Add().Worksheets(1), Fn.Worksheet)
            sheet.Range("A3").EntireRow.Hidden = True
            sheet.Range("C1").EntireColumn.Hidden = True

            Dim state = InitialRangeState.FromFullRange(sheet.Range("B2", "D5"), application)

            Assert.NotNull(state.HiddenRange)
            ' The range grew by a row and a column before the update: only the hidden ones count.
            Assert.Equal({3}, state.GetHiddenRowIds(sheet.Range("B2", "E6")))
            Assert.Equal({3}, state.GetHiddenColumnIds(sheet.Range("B2", "E6")))
            Assert.Empty(state.GetHiddenRowIds(sheet.Range("B4", "D6")))
        End Sub

        <Fact>
        Public Sub NothingHiddenLeavesNoHiddenRange()
            Dim application As New Fn.Application()
            Dim sheet = CType(application.Workbooks.Add().Worksheets(1), Fn.Worksheet)
            Assert.Null(InitialRangeState.FromFullRange(sheet.Range("A1", "B2"), application).HiddenRange)
        End Sub
    End Class
End Namespace
