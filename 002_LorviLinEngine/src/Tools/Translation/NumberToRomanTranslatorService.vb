' Adapts the number-translator interface to uppercase Roman numerals; values outside 1 to 3999
' throw.
Namespace Tools.Translation
    Public Class NumberToRomanTranslatorService
        Implements INumberTranslatorService

        Public Function Translate(index As Integer) As String Implements INumberTranslatorService.Translate
            Return Translator.IntToRoman(index)
        End Function
    End Class
End Namespace
