Imports System.Collections.Generic
Imports System.Linq
Imports System.Text.RegularExpressions

Namespace ExcelToolbox.CopyPaste.Formulas
Public Class FormulaReplacer

    Private ReadOnly _regex As Regex
    Private ReadOnly _replacements As Dictionary(Of String, String)

    Public Sub New(ByVal replacements As Dictionary(Of String, String))
        ' For each key, escape it then concatenate with | item
        ' (ToBeEscaped1|ToBeEscaped2|...)
        Dim grouped = String.Join("|", replacements.Keys.OrderByDescending(Function(k) k.Length).Select(AddressOf Regex.Escape))
        ' Then replace the key in formula: not preceded by a word character or $, and ending at a word boundary
        Dim pattern As String = "(^|[^\w\$])(" & grouped & ")\b"
        Me._regex = New Regex(pattern)

        ' Every group-2 match is exactly one of these keys, so the lookup in Replace finds it.
        Me._replacements = replacements.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
    End Sub

    Public Function Replace(ByVal input As String) As String
        Return _regex.Replace(input, Function(match)
                                         ' The preceding character is consumed by the match and
                                         ' must be written back.
                                         Dim prefix = match.Groups(1).Value
                                         Dim oldValue As String = match.Groups(2).Value
                                         Dim newValue = _replacements(oldValue)
                                         Return prefix + newValue
                                     End Function)
    End Function
End Class
End Namespace
