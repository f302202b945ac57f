' Rewrites Excel formula text to scale it by 1000 or flip its sign, and removes a matching earlier
' rewrite instead of nesting another one. Each public method first tests the formula against the
' wrapper the opposite operation produces. On a match it returns the captured inner expression
' behind a fresh equals sign. Otherwise it wraps the whole formula in its own wrapper. So Divide
' output matches Multiply's pattern and the reverse, while ChangeSign matches its own output.
Imports System.Text.RegularExpressions

Namespace ExcelToolbox.Operation

    Friend Class FormulaOperation

        ''' <summary>
        ''' IgnorePatternWhitespace makes the spaces in the patterns below layout only, so
        ''' whitespace in a formula is matched only by the explicit \s* tokens; ExplicitCapture
        ''' leaves the named group as the only capture.
        ''' </summary>
        Private Const RegexOptions As RegexOptions =
                System.Text.RegularExpressions.RegexOptions.ExplicitCapture _
                Or System.Text.RegularExpressions.RegexOptions.CultureInvariant _
                Or System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace _
                Or System.Text.RegularExpressions.RegexOptions.IgnoreCase _
                Or System.Text.RegularExpressions.RegexOptions.Compiled

        Private Const ContentGroup = "ContentGroup"

        Private Shared ReadOnly PatternMultiplier As String =
            String.Format(" ^ = \s* \( (?<{0}>.*) \) \s* / \s* 1000 $", ContentGroup)

        Private Shared ReadOnly PatternDivider As String =
            String.Format(" ^ = \s* \( (?<{0}>.*) \) \s* \* \s* 1000 $", ContentGroup)

        Private Shared ReadOnly PatternChangeSign As String =
            String.Format(" ^ = \s* \( (?<{0}>.*) \) \s* \* \s* \(-1\) $", ContentGroup)

        Private Shared ReadOnly RegexMultiplier As New Regex(PatternMultiplier, RegexOptions)
        Private Shared ReadOnly RegexDivider As New Regex(PatternDivider, RegexOptions)
        Private Shared ReadOnly RegexChangeSign As New Regex(PatternChangeSign, RegexOptions)

        ''' <summary>
        ''' Example: "=(A1+B1)/1000" matches and becomes "=A1+B1", while "=A1" does not match and
        ''' becomes "=(A1) * 1000". The formula must begin with an equals sign, because its first
        ''' character is dropped without a check.
        ''' </summary>
        Public Shared Function Multiply(formula As String) As String
            Dim operationMatch As Match = RegexMultiplier.Match(formula)
            If operationMatch.Success Then
                Return "=" & operationMatch.Groups(ContentGroup).Value
            Else
                Dim formulaWithoutEqualSign As String = formula.Substring(1, formula.Length - 1)
                Return String.Format("=({0}) * 1000", formulaWithoutEqualSign)
            End If
        End Function

        Public Shared Function Divide(formula As String) As String
            Dim operationMatch As Match = RegexDivider.Match(formula)
            If operationMatch.Success Then
                Return "=" & operationMatch.Groups(ContentGroup).Value
            Else
                Dim formulaWithoutEqualSign As String = formula.Substring(1, formula.Length - 1)
                Return String.Format("=({0}) / 1000", formulaWithoutEqualSign)
            End If
        End Function

        ''' <summary>
        ''' ChangeSign("=(A1) * (-1)") returns "=A1", so applying it twice gives back the plain
        ''' formula.
        ''' </summary>
        Public Shared Function ChangeSign(formula As String) As String
            Dim operationMatch As Match = RegexChangeSign.Match(formula)
            If operationMatch.Success Then
                Return "=" & operationMatch.Groups(ContentGroup).Value
            Else
                Dim formulaWithoutEqualSign As String = formula.Substring(1, formula.Length - 1)
                Return String.Format("=({0}) * (-1)", formulaWithoutEqualSign)
            End If
        End Function

    End Class

End Namespace
