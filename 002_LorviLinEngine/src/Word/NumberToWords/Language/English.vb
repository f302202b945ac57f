Namespace Word.NumberToWords.Language
    ''' <summary>
    ''' Spells whole numbers in English words, up to hundreds of billions (short scale, with
    ''' hyphenated tens such as "forty-two").
    ''' </summary>
    Friend Class English
        Implements ILanguage

        Private Shared ReadOnly Units As String() = {"zero", "one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten",
            "eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen"}
        Private Shared ReadOnly Tens As String() = {"", "", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety"}
        Private Shared ReadOnly Scales As New List(Of KeyValuePair(Of Long, String)) From {
            New KeyValuePair(Of Long, String)(1000000000L, "billion"),
            New KeyValuePair(Of Long, String)(1000000L, "million"),
            New KeyValuePair(Of Long, String)(1000L, "thousand")}

        Public ReadOnly Property [And] As String Implements ILanguage.And
            Get
                Return "and"
            End Get
        End Property

        ''' <summary>
        ''' English needs no word between an exact number of millions and the currency.
        ''' </summary>
        Public ReadOnly Property De As String Implements ILanguage.De
            Get
                Return ""
            End Get
        End Property

        Public Function WriteInFull(txt As String) As String Implements ILanguage.WriteInFull
            Dim number = Long.Parse(txt)
            If number = 0 Then Return Units(0)
            Dim words As New List(Of String)
            For Each scale In Scales
                If number >= scale.Key Then
                    words.Add(BelowThousand(number \ scale.Key) & " " & scale.Value)
                    number = number Mod scale.Key
                End If
            Next
            If number > 0 Then words.Add(BelowThousand(number))
            Return String.Join(" ", words)
        End Function

        Private Shared Function BelowThousand(number As Long) As String
            Dim words As New List(Of String)
            If number >= 100 Then
                words.Add(Units(CInt(number \ 100)) & " hundred")
                number = number Mod 100
            End If
            If number >= 20 Then
                words.Add(Tens(CInt(number \ 10)) & If(number Mod 10 > 0, "-" & Units(CInt(number Mod 10)), ""))
            ElseIf number > 0 Then
                words.Add(Units(CInt(number)))
            End If
            Return String.Join(" ", words)
        End Function
    End Class
End Namespace
