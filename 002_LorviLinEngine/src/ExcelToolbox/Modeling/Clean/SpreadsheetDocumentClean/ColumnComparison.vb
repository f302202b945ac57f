' Treats spreadsheet column letters as bijective base-26 numbers, where A is 1 and Z is 26. It
' orders columns, converts them to indexes and steps forward to later columns, all ignoring letter
' case. A shared dictionary caches each letter's value.
Imports LorviLin.Common.Extensions

Namespace ExcelToolbox.Modeling.Clean.SpreadsheetDocumentClean
    Module ColumnComparison

        Const CharCodeOfA As Integer = 65

        Private ReadOnly CharIndexes As New Dictionary(Of Char, Integer)

        ''' <summary>
        ''' Orders by length first, so "AA" is greater than "Z". Equal lengths compare the
        ''' upper-cased letters one by one, and identical strings give False.
        ''' </summary>
        Function GreaterThan(a As String, b As String) As Boolean
            Dim upperA = a.ToUpper()
            Dim upperB = b.ToUpper()
            Dim lengthA = a.Length
            Dim lengthB = b.Length
            If lengthA <> lengthB Then
                Return lengthA > lengthB
            End If
            For i As Integer = 0 To lengthA - 1
                If upperA(i) <> upperB(i) Then
                    Return upperA(i) > upperB(i)
                End If
            Next
            Return False
        End Function

        Function ColumnIndex(column As String) As Integer
            Dim columnIndexNumber As Integer = 0
            For Each character In column
                ' There is no zero digit, so "AB" gives 1*26+2 = 28. An empty string gives 0.
                columnIndexNumber = columnIndexNumber * 26 + CharIndex(character)
            Next
            Return columnIndexNumber
        End Function

        Function NextColumn(column As String, times As Integer) As String
            ' When times is zero or less, the column comes back unchanged.
            For i = 1 To times
                column = NextColumn(column)
            Next
            Return column
        End Function

        Private Function CharIndex(character As Char) As Integer
            Dim upperChar = Char.ToUpper(character)
            Dim index As Integer

            If CharIndexes.TryGetValue(upperChar, index) Then
                Return index
            Else
                ' 'C' gives 67-65+1 = 3, and the value is stored so later calls skip the
                ' arithmetic.
                index = Asc(upperChar) - CharCodeOfA + 1
                CharIndexes(upperChar) = index
                Return index
            End If
        End Function

        Private Function NextColumn(column As String) As String
            Dim chars As Char() = column.ToUpper().Cast(Of Char).ToArray()

            Dim last As Integer = chars.Length - 1
            ' Works from the rightmost letter like an odometer. "AZ" gives "BA", and "ZZ" carries
            ' past the front, so an extra A is prepended to give "AAA".
            For i = last To 0 Step -1
                If chars(i) = "Z"c Then
                    chars(i) = "A"c
                    If i = 0 Then
                        chars = "A"c.Yield().Concat(chars).ToArray()
                    End If
                Else
                    chars(i) = NextChar(chars(i))
                    Exit For
                End If
            Next
            Return New String(chars)
        End Function

        Private Function NextChar(character As Char) As Char
            Return Chr(Asc(character) + 1)
        End Function


    End Module
End Namespace
