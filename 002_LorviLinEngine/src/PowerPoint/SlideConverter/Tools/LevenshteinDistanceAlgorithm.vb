Namespace PowerPoint.SlideConverter.Tools
    Public Class LevenshteinDistanceAlgorithm
        ''' <summary>
        ''' Use LevenshteinDistance algorithm to compute the closest match between the input string and a set of candidate values.
        ''' </summary>
        Public Shared Function ClosestMatch(input As String, values As IEnumerable(Of String)) As String

            ' First throws on an empty sequence. Because the test is strict, the earliest of
            ' equally distant candidates is kept.
            Dim bestMatch As String = values.First
            Dim currentDistance As Integer = Integer.MaxValue

            For Each match In values
                Dim distance = LevenshteinDistance(input, match)
                If distance < currentDistance Then
                    currentDistance = distance
                    bestMatch = match
                End If
            Next

            Return bestMatch
        End Function

        ''' <summary>
        ''' Compute the Levenshtein distance between the two given strings
        ''' </summary>
        ''' <returns>The number of insertions, deletions and substitutions</returns>
        Public Shared Function LevenshteinDistance(a As String, b As String) As Integer

            ' Sanity checks - do we have data on both sides?
            If String.IsNullOrEmpty(a) Then Return If(b?.Length, 0)
            ' When one side is null or empty, the distance is the other's length. Both empty gives
            ' 0.
            If String.IsNullOrEmpty(b) Then Return If(a?.Length, 0)

            ' Distance table between the two strings
            Dim d As Integer(,) = InitiliazeDistanceTable(a, b)

            ' For each character in the first string...
            For i As Integer = 1 To d.GetUpperBound(0)

                ' Scan each character in the second string...
                For j As Integer = 1 To d.GetUpperBound(1)

                    ' Determine whether to apply a penalty for substition
                    Dim substitute As Integer = If(a(i - 1) = b(j - 1), 0, 1)

                    ' Compute the minimum
                    Dim remove As Integer = d(i - 1, j) + 1
                    Dim insert As Integer = d(i, j - 1) + 1
                    Dim substitution As Integer = d(i - 1, j - 1) + substitute
                    ' Cheapest of deletion, insertion or substitution. For example, "kitten" to
                    ' "sitting" is 3.
                    d(i, j) = Math.Min(Math.Min(remove, insert), substitution)

                Next
            Next

            ' Return the number of modifications made
            Return d(d.GetUpperBound(0), d.GetUpperBound(1))
        End Function

        ''' <summary>
        ''' Initiliaze table that tracks changes being made to string to determine it's real distance
        ''' </summary>
        Private Shared Function InitiliazeDistanceTable(a As String, b As String) As Integer(,)
            ' Sized (a.Length + 1) by (b.Length + 1), so the upper bounds equal the string
            ' lengths. Time and memory grow with their product.
            Dim d As Integer(,) = New Integer(a.Length, b.Length) {}

            ' Initialize the tracking matricies of distance
            For i As Integer = 0 To d.GetUpperBound(0)
                ' Turning the first i characters into an empty string costs i deletions. The loop
                ' below counts insertions the same way.
                d(i, 0) = i
            Next
            For j As Integer = 0 To d.GetUpperBound(1)
                d(0, j) = j
            Next
            Return d
        End Function
    End Class
End Namespace
