' Lowercases Roman numerals for the number-translator interface, for example 14 gives xiv; only 1
' to 3999 is accepted.
Namespace Tools.Translation
    Public Class NumberToSmallRomanTranslatorService
        Implements INumberTranslatorService

        Public Function Translate(index As Integer) As String Implements INumberTranslatorService.Translate
            Return Translator.IntToRoman(index).ToLower()
        End Function
    End Class
End Namespace
