Imports LorviLin.Common.Language
Imports LorviLin.Engine.WordToolbox.SmartCheck
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI
Imports LorviLin.Engine.WordToolbox.SmartCheck.Warnings
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Word
    Public Class SmartCheckTests
        Private Shared Function NewDocument(text As String) As MsWord.Document
            Dim document = New MsWord.Application().Documents.Add()
            document.Content.Text = text
            Return document
        End Function

        ''' <summary>
        ''' Runs the checker on the whole document, fixes what it finds and returns the new text.
        ''' </summary>
        Private Shared Function CheckAndFix(checkerType As Type, text As String, language As SupportedLanguages) As String
            Dim previous = Options.Lang
            Options.Lang = language
            Try
                Dim document = NewDocument(text)
                Dim checker = DirectCast(Activator.CreateInstance(checkerType, nonPublic:=True), IChecker)
                Dim warnings = checker.Parse(New WordRangeWrapper(document.Content))
                Assert.Single(warnings)
                warnings(0).Fix(warnings(0).FixParameter)
                Assert.Equal(CheckResult.NoError, warnings(0).Status)
                Return document.Content.Text
            Finally
                Options.Lang = previous
            End Try
        End Function

        <Theory>
        <InlineData(GetType(DoubleSpaceChecker), "Hello  world.", "Hello world.")>
        <InlineData(GetType(ColonChecker), "Note : text", "Note: text")>
        <InlineData(GetType(CommaChecker), "one ,two", "one, two")>
        <InlineData(GetType(SemiColonChecker), "one ;two", "one; two")>
        <InlineData(GetType(QuestionMarkChecker), "Why ? Because", "Why? Because")>
        <InlineData(GetType(ExclamationMarkChecker), "Wow ! Yes", "Wow! Yes")>
        <InlineData(GetType(LeftParenthesisChecker), "note(1) here", "note (1) here")>
        <InlineData(GetType(RightParenthesisChecker), "note (1)here", "note (1) here")>
        <InlineData(GetType(LeftSquareBracketChecker), "note[1] here", "note [1] here")>
        <InlineData(GetType(RightSquareBracketChecker), "note [1]here", "note [1] here")>
        <InlineData(GetType(QuotesLanguageChecker), "He said «yes» there", "He said " & ChrW(&H201C) & "yes" & ChrW(&H201D) & " there")>
        <InlineData(GetType(OpeningQuotationMarkChecker), "He said " & ChrW(&H201C) & " yes" & ChrW(&H201D) & " there", "He said " & ChrW(&H201C) & "yes" & ChrW(&H201D) & " there")>
        <InlineData(GetType(ClosingQuotationMarkChecker), "He said " & ChrW(&H201C) & "yes " & ChrW(&H201D) & " there", "He said " & ChrW(&H201C) & "yes" & ChrW(&H201D) & " there")>
        Public Sub EachEnglishRuleFindsAndFixesItsCase(checkerType As Type, text As String, fixedText As String)
            Assert.Equal(fixedText, CheckAndFix(checkerType, text, SupportedLanguages.English))
        End Sub

        <Theory>
        <InlineData(GetType(ColonChecker), "Note: texte", "Note" & ChrW(160) & ": texte")>
        <InlineData(GetType(QuestionMarkChecker), "Pourquoi? Parce que", "Pourquoi" & ChrW(160) & "? Parce que")>
        <InlineData(GetType(OpeningQuotationMarkChecker), "Il dit «oui" & ChrW(160) & "» alors", "Il dit «" & ChrW(160) & "oui" & ChrW(160) & "» alors")>
        <InlineData(GetType(ClosingQuotationMarkChecker), "Il dit «" & ChrW(160) & "oui» alors", "Il dit «" & ChrW(160) & "oui" & ChrW(160) & "» alors")>
        Public Sub FrenchRulesPutANonBreakingSpaceBeforeTheSign(checkerType As Type, text As String, fixedText As String)
            Assert.Equal(fixedText, CheckAndFix(checkerType, text, SupportedLanguages.French))
        End Sub

        <Theory>
        <InlineData(GetType(DoubleSpaceChecker), "Three   spaces stay.")>
        <InlineData(GetType(ColonChecker), "Note: text")>
        <InlineData(GetType(CommaChecker), "1,5 and one, two")>
        <InlineData(GetType(LeftParenthesisChecker), "note (1) here")>
        Public Sub CorrectTextRaisesNoWarning(checkerType As Type, text As String)
            Dim checker = DirectCast(Activator.CreateInstance(checkerType, nonPublic:=True), IChecker)
            Assert.Empty(checker.Parse(New WordRangeWrapper(NewDocument(text).Content)))
        End Sub

        <Fact>
        Public Sub AnUnclosedBracketIsReportedWithoutAFix()
            Dim warnings = New ForgottenBracketChecker().Parse(New WordRangeWrapper(NewDocument("see [ref here").Content))
            Assert.Empty(warnings)
            warnings = New ForgottenBracketChecker().Parse(New WordRangeWrapper(NewDocument("see [ref] here").Content))
            Dim warning = Assert.Single(warnings)
            Assert.IsType(Of UnsolvableWarning)(warning)
            Assert.Throws(Of NotSupportedException)(Sub() warning.Fix(Nothing))
        End Sub

        ''' <summary>
        ''' The document's ranges, as WordContentProvider gives them, without the engine's end of
        ''' computation.
        ''' </summary>
        Private Class DocumentContent
            Implements IContentProvider
            Private ReadOnly _document As MsWord.Document
            Public Sub New(document As MsWord.Document)
                _document = document
            End Sub
            Public Function GetAllRanges() As List(Of WordRangeWrapper) Implements IContentProvider.GetAllRanges
                Return New List(Of WordRangeWrapper) From {New WordRangeWrapper(_document.Content)}
            End Function
            Public Sub PrepareDocForComputations() Implements IContentProvider.PrepareDocForComputations
            End Sub
            Public Sub RestoreDocAfterComputations() Implements IContentProvider.RestoreDocAfterComputations
            End Sub
        End Class

        <Fact>
        Public Sub TheControllerRunsTheEnabledRulesOverTheDocument()
            Options.Instance.PlaceholderChecker = False
            Dim controller As New SmartCheckController(New DocumentContent(NewDocument("Hello  world ,again")))

            Assert.Equal({Messages.Instance.SmartCheck.WarningName.DoubleSpace, Messages.Instance.SmartCheck.WarningName.Comma},
                         controller.FindWarnings().Select(Function(w) w.Name).ToArray())
            Options.Instance.CommaChecker = False
            Assert.Single(controller.FindWarnings())
            Options.Instance.CommaChecker = True
        End Sub
    End Class
End Namespace
