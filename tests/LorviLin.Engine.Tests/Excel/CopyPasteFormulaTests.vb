Imports LorviLin.Engine.ExcelToolbox.CopyPaste.Formulas
Imports Xunit

Namespace Excel
    ''' <summary>
    ''' Pasting formulas rewrites the references they name: only a whole reference, not one that is
    ''' absolute or part of a longer name, and the longest one first.
    ''' </summary>
    Public Class CopyPasteFormulaTests
        <Fact>
        Public Sub OnlyWholeRelativeReferencesAreReplaced()
            Dim replacer As New FormulaReplacer(New Dictionary(Of String, String) From {{"A1", "B7"}, {"A10", "C3"}})
            Assert.Equal("=B7+AA1+$A1+C3*B7", replacer.Replace("=A1+AA1+$A1+A10*A1"))
        End Sub
    End Class
End Namespace
