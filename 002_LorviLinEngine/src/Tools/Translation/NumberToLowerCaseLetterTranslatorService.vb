' Adapts the number-translator interface to lowercase spreadsheet-style letters, for example 1
' gives a and 27 gives aa.
Namespace Tools.Translation
    Public Class NumberToLowerCaseLetterTranslatorService
        Implements INumberTranslatorService

        Public Function Translate(index As Integer) As String Implements INumberTranslatorService.Translate
            Return Translator.IntToLetter(index)
        End Function
    End Class
End Namespace
