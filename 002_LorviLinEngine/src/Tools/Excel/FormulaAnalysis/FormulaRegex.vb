Imports System.Text.RegularExpressions

Namespace Tools.Excel.FormulaAnalysis
    ''' <summary>
    ''' The parts of one formula: the references it takes values from (its precedents) and its
    ''' blocks, the function calls that can be evaluated on their own. Text between double quotes
    ''' is never read as a reference or a call.
    ''' </summary>
    Public Class FormulaRegex
        Private Shared ReadOnly Builder As New FormulaRegexBuilder()
        Private Shared ReadOnly StringLiteral As New Regex("""(?:[^""]|"""")*""")
        Private Shared ReadOnly FunctionName As New Regex("(?<![\w.])[A-Za-z_][\w.]*\(")

        Public ReadOnly Property PrecedentsFormulaParts As List(Of PrecedentFormulaPart)
        Public ReadOnly Property Blocks As List(Of BlockFormulaPart)

        Public Sub New(formula As String)
            Dim text = If(formula, String.Empty)
            ' Literals are blanked out, keeping every position in the formula where it was.
            Dim searched = StringLiteral.Replace(text, Function(m) New String(" "c, m.Length))
            PrecedentsFormulaParts = Builder.ReferenceRegex.Matches(searched).Cast(Of Match).
                Select(Function(m) New PrecedentFormulaPart(m.Index, text.Substring(m.Index, m.Length),
                                                             NothingIfEmpty(m.Groups("book").Value), NothingIfEmpty(m.Groups("path").Value),
                                                             NothingIfEmpty(If(m.Groups("right").Success, m.Groups("left").Value, Nothing)),
                                                             NothingIfEmpty(m.Groups("right").Value))).ToList()
            Blocks = FunctionName.Matches(searched).Cast(Of Match).
                Select(Function(m) ToBlock(text, searched, m)).
                Where(Function(block) block IsNot Nothing).ToList()
        End Sub

        ''' <summary>
        ''' The call from its name to its closing parenthesis, or Nothing when it is not closed.
        ''' </summary>
        Private Shared Function ToBlock(text As String, searched As String, name As Match) As BlockFormulaPart
            Dim openingIndex = name.Index + name.Length - 1
            Dim depth = 0
            For index = openingIndex To searched.Length - 1
                If searched(index) = "("c Then depth += 1
                If searched(index) = ")"c Then depth -= 1
                If depth = 0 Then
                    Return New BlockFormulaPart(name.Index, text.Substring(name.Index, index - name.Index + 1),
                                                text.Substring(openingIndex + 1, index - openingIndex - 1))
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function NothingIfEmpty(value As String) As String
            Return If(String.IsNullOrEmpty(value), Nothing, value)
        End Function
    End Class
End Namespace
