Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports Xunit

Namespace Tools
    ''' <summary>
    ''' The references and blocks of a formula, as the Excel formula tools read them.
    ''' </summary>
    Public Class FormulaRegexTests
        <Fact>
        Public Sub ReferencesKeepTheirBookPathAndSheetsAndTextIsNoReference()
            Dim formula = "=SUM('C:\data\[Book.xlsx]Sales'!$A$1:B2,Sheet1:Sheet3!C3,""A1"")+D4"
            Dim parts = New FormulaRegex(formula).PrecedentsFormulaParts

            Assert.Equal({"'C:\data\[Book.xlsx]Sales'!$A$1:B2", "Sheet1:Sheet3!C3", "D4"}, parts.Select(Function(p) p.TextInFormula))
            Assert.True(parts(0).WbIsClosed)
            Assert.Equal("C:\data\Book.xlsx", parts(0).WbFullName)
            Assert.Equal(("Sheet1", "Sheet3"), (parts(1).ThreeDLeft, parts(1).ThreeDRight))
            Assert.False(parts(2).ContainsBookName)
            Assert.Equal(formula.IndexOf("D4"), parts(2).PositionInFomula)
        End Sub

        <Fact>
        Public Sub ABlockIsAFunctionCallUpToItsClosingParenthesis()
            Dim blocks = New FormulaRegex("=ROUND(SUM(A1,(B1)),2)+LEN("")"")").Blocks

            Assert.Equal({"ROUND(SUM(A1,(B1)),2)", "SUM(A1,(B1))", "LEN("")"")"}, blocks.Select(Function(b) b.TextInFormula))
            Assert.Equal("A1,(B1)", blocks(1).Inside)
        End Sub

        <Fact>
        Public Sub EachCellOfARangeIsFoundWithItsDollarMarkers()
            Dim matches = New FormulaRegexBuilder().SingleCellRegex.Matches("A1:$B$2").Cast(Of Text.RegularExpressions.Match).ToList()
            Assert.Equal({"A1", "$B$2"}, matches.Select(Function(m) m.Value))
            Assert.True(matches(1).Groups("RowAbsoluteIndicator").Success AndAlso matches(1).Groups("ColumnAbsoluteIndicator").Success)
            Assert.False(matches(0).Groups("RowAbsoluteIndicator").Success)
        End Sub
    End Class
End Namespace
