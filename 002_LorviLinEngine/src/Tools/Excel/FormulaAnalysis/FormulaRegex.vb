Imports System.Text.RegularExpressions

Namespace Tools.Excel.FormulaAnalysis

    ''' <summary>
    ''' The parts of one formula: its precedents (the references and names it reads) and its blocks
    ''' (the function calls inside it, each of which can be evaluated on its own). Text constants are
    ''' skipped. A function call that is the whole formula is not a block.
    ''' </summary>
    Public Class FormulaRegex

        Private Shared ReadOnly Builder As New FormulaRegexBuilder()
        Private Shared ReadOnly NotNames As String() = {"TRUE", "FALSE", "VRAI", "FAUX"}

        Public ReadOnly Property PrecedentsFormulaParts As New List(Of PrecedentFormulaPart)
        Public ReadOnly Property Blocks As New List(Of BlockFormulaPart)

        Public Sub New(formula As String)
            If String.IsNullOrEmpty(formula) Then Return
            ' Text constants are blanked out with spaces so that positions stay those of the formula.
            Dim masked As String = Builder.StringConstantRegex.Replace(formula, Function(m) New String(" "c, m.Length))
            FindPrecedents(formula, masked)
            FindBlocks(formula, masked)
        End Sub

        Private Sub FindPrecedents(formula As String, masked As String)
            For Each m As Match In Builder.PrecedentRegex.Matches(masked)
                If m.Groups("name").Success AndAlso NotNames.Contains(m.Groups("name").Value.ToUpperInvariant()) Then Continue For
                Dim left As String = Unquote(m.Groups("left").Value)
                Dim right As String = Unquote(m.Groups("right").Value)
                Dim threeDLeft As String = If(m.Groups("right").Success, left, Nothing)
                Dim threeDRight As String = If(m.Groups("right").Success, right, Nothing)
                PrecedentsFormulaParts.Add(New PrecedentFormulaPart(m.Index, formula.Substring(m.Index, m.Length),
                                                                    m.Groups("book").Value, m.Groups("path").Value, threeDLeft, threeDRight))
            Next
        End Sub

        Private Sub FindBlocks(formula As String, masked As String)
            Dim bodyStart As Integer = If(masked.StartsWith("="), 1, 0)
            Dim position As Integer = bodyStart
            Do
                Dim m As Match = Builder.FunctionStartRegex.Match(masked, position)
                If Not m.Success Then Exit Do
                Dim closing As Integer = FindClosingParenthesis(masked, m.Index + m.Length)
                If closing < 0 Then Exit Do
                Dim text As String = formula.Substring(m.Index, closing - m.Index + 1)
                Dim inside As String = formula.Substring(m.Index + m.Length, closing - m.Index - m.Length)
                Dim isWholeFormula As Boolean = m.Index = bodyStart AndAlso masked.Substring(closing + 1).Trim().Length = 0
                If Not isWholeFormula Then Blocks.Add(New BlockFormulaPart(m.Index, text, inside))
                position = closing + 1
            Loop
        End Sub

        Private Shared Function FindClosingParenthesis(masked As String, start As Integer) As Integer
            Dim depth As Integer = 1
            For i As Integer = start To masked.Length - 1
                If masked(i) = "("c Then depth += 1
                If masked(i) = ")"c Then depth -= 1
                If depth = 0 Then Return i
            Next
            Return -1
        End Function

        Private Shared Function Unquote(sheetName As String) As String
            Return sheetName.Replace("''", "'")
        End Function

    End Class

End Namespace
