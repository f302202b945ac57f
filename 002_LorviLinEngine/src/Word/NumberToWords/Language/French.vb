Namespace Word.NumberToWords.Language
    ''' <summary>
    ''' Spells whole numbers in French words, up to hundreds of milliards, with the traditional
    ''' rules: "et un" and "et onze" in the tens up to sixty, "quatre-vingts" and "cents" plural
    ''' only at the end of a number and never before "mille", which never takes an s.
    ''' </summary>
    Friend Class French
        Implements ILanguage

        Private Shared ReadOnly Units As String() = {"zéro", "un", "deux", "trois", "quatre", "cinq", "six", "sept", "huit", "neuf", "dix",
            "onze", "douze", "treize", "quatorze", "quinze", "seize"}
        Private Shared ReadOnly Tens As String() = {"", "dix", "vingt", "trente", "quarante", "cinquante", "soixante"}

        Public ReadOnly Property [And] As String Implements ILanguage.And
            Get
                Return "et"
            End Get
        End Property

        ''' <summary>
        ''' Put before the currency after an exact number of millions: "deux millions de livres".
        ''' </summary>
        Public ReadOnly Property De As String Implements ILanguage.De
            Get
                Return "de "
            End Get
        End Property

        Public Function WriteInFull(txt As String) As String Implements ILanguage.WriteInFull
            Dim number = Long.Parse(txt)
            If number = 0 Then Return Units(0)
            Dim words As New List(Of String)
            For Each scale In {New KeyValuePair(Of Long, String)(1000000000L, "milliard"), New KeyValuePair(Of Long, String)(1000000L, "million")}
                If number >= scale.Key Then
                    Dim count = number \ scale.Key
                    words.Add(BelowThousand(count, True) & " " & scale.Value & If(count > 1, "s", ""))
                    number = number Mod scale.Key
                End If
            Next
            If number >= 1000 Then
                Dim count = number \ 1000
                words.Add(If(count = 1, "mille", BelowThousand(count, False) & " mille"))
                number = number Mod 1000
            End If
            If number > 0 Then words.Add(BelowThousand(number, True))
            Return String.Join(" ", words)
        End Function

        ''' <param name="canTakePlural">False before "mille", where "cent" and "quatre-vingt" stay singular.</param>
        Private Shared Function BelowThousand(number As Long, canTakePlural As Boolean) As String
            Dim hundreds = CInt(number \ 100)
            Dim rest = CInt(number Mod 100)
            If hundreds = 0 Then Return BelowHundred(rest, canTakePlural)
            Dim words = If(hundreds = 1, "cent", Units(hundreds) & " cent")
            If rest = 0 Then Return words & If(hundreds > 1 AndAlso canTakePlural, "s", "")
            Return words & " " & BelowHundred(rest, canTakePlural)
        End Function

        Private Shared Function BelowHundred(number As Integer, canTakePlural As Boolean) As String
            If number <= 16 Then Return Units(number)
            If number < 20 Then Return "dix-" & Units(number - 10)
            Dim ten = number \ 10
            Dim unit = number Mod 10
            Select Case ten
                Case 7
                    Return "soixante" & If(unit = 1, " et ", "-") & BelowHundred(10 + unit, canTakePlural)
                Case 8
                    If unit = 0 Then Return "quatre-vingt" & If(canTakePlural, "s", "")
                    Return "quatre-vingt-" & Units(unit)
                Case 9
                    Return "quatre-vingt-" & BelowHundred(10 + unit, canTakePlural)
                Case Else
                    If unit = 0 Then Return Tens(ten)
                    Return Tens(ten) & If(unit = 1, " et un", "-" & Units(unit))
            End Select
        End Function
    End Class
End Namespace
