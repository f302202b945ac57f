' Uppercases spreadsheet-style letters for the number-translator interface, for example 28 gives
' AB; zero or negatives give an empty string.
Namespace Tools.Translation
    Public Class NumberToUpperCaseLetterTranslatorService
        Implements INumberTranslatorService

        Public Function Translate(index As Integer) As String Implements INumberTranslatorService.Translate
            Return Translator.IntToLetter(index).ToUpper()
        End Function
    End Class
End Namespace
