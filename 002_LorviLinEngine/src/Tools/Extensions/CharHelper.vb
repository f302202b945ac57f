' Produces the 52 ASCII letters by mapping two 26-code ranges, starting at "A" and at "a", to
' characters and joining them with a set union, uppercase first.
Namespace Tools.Extensions
Public Class CharHelper

    Private Const AlphabetSize As Integer = 26 'A-Z

    Public Shared Function GetAllLetters() As IEnumerable(Of Char)
        Return GetAllUpperLetters().Union(GetAllLowerLetters())
    End Function

    Private Shared Function GetAllUpperLetters() As IEnumerable(Of Char)
        Return Enumerable.Range(Asc("A"), AlphabetSize).Select(Function(c) Chr(c))
    End Function

    Private Shared Function GetAllLowerLetters() As IEnumerable(Of Char)
        Return Enumerable.Range(Asc("a"), AlphabetSize).Select(Function(c) Chr(c))
    End Function
End Class
End Namespace
