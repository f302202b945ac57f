' Adapts the number-translator interface to Chinese numerals via Translator.IntToChinese, which
' rejects negative input.
Namespace Tools.Translation
    Public Class NumberToChineseTranslatorService
        Implements INumberTranslatorService

        Public Function Translate(index As Integer) As String Implements INumberTranslatorService.Translate
            Return Translator.IntToChinese(index)
        End Function
    End Class
End Namespace
