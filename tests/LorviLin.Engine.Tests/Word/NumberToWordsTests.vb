Imports LorviLin.Engine.Word.NumberToWords.Language
Imports Xunit

Namespace Word
    Public Class NumberToWordsTests
        <Theory>
        <InlineData("0", "zero")>
        <InlineData("7", "seven")>
        <InlineData("42", "forty-two")>
        <InlineData("100", "one hundred")>
        <InlineData("1215", "one thousand two hundred fifteen")>
        <InlineData("3000000", "three million")>
        <InlineData("999999999999", "nine hundred ninety-nine billion nine hundred ninety-nine million nine hundred ninety-nine thousand nine hundred ninety-nine")>
        <InlineData("05", "five")>
        Public Sub EnglishSpellsEachScale(number As String, expected As String)
            Assert.Equal(expected, New English().WriteInFull(number))
        End Sub

        <Theory>
        <InlineData("0", "zéro")>
        <InlineData("17", "dix-sept")>
        <InlineData("21", "vingt et un")>
        <InlineData("71", "soixante et onze")>
        <InlineData("77", "soixante-dix-sept")>
        <InlineData("80", "quatre-vingts")>
        <InlineData("81", "quatre-vingt-un")>
        <InlineData("91", "quatre-vingt-onze")>
        <InlineData("200", "deux cents")>
        <InlineData("201", "deux cent un")>
        <InlineData("1000", "mille")>
        <InlineData("80000", "quatre-vingt mille")>
        <InlineData("200000", "deux cent mille")>
        <InlineData("2000000", "deux millions")>
        <InlineData("1000000001", "un milliard un")>
        Public Sub FrenchFollowsTheAgreementRules(number As String, expected As String)
            Assert.Equal(expected, New French().WriteInFull(number))
        End Sub
    End Class
End Namespace
