Imports LorviLin.Engine.Word.NumberToWords.Currency
Imports LorviLin.Engine.Word.NumberToWords.Language
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Word
    Public Class NumberToWordsJobTests
        <Theory>
        <InlineData(CurrencyType.Euro, LanguageChoice.English, "1234.50", "1234.50 (one thousand two hundred thirty-four euros and fifty cents)")>
        <InlineData(CurrencyType.Dollar, LanguageChoice.English, "1.01", "1.01 (one dollar and one cent)")>
        <InlineData(CurrencyType.Pound, LanguageChoice.English, "0.5", "0.5 (fifty pence)")>
        <InlineData(CurrencyType.Euro, LanguageChoice.French, "3000000", "3000000 (trois millions de euros)")>
        <InlineData(CurrencyType.Pound, LanguageChoice.French, "21,05", "21,05 (vingt et un livres et cinq pence)")>
        Public Sub TheSelectedAmountIsWrittenInWordsAfterIt(currency As CurrencyType, language As LanguageChoice, amount As String, expected As String)
            Dim document = New MsWord.Application().Documents.Add()
            document.Content.Text = amount
            Dim selection = document.Content

            Dim numberToWords As New LorviLin.Engine.Word.NumberToWords.NumberToWords(currency, language)
            numberToWords.Apply(selection)

            Assert.Equal(expected, document.Content.Text)
        End Sub
    End Class
End Namespace
