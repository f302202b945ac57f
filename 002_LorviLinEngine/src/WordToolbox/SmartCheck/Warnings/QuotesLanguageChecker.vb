' Finds pairs of quotation marks in a range and flags pairs that use the other language's quote
' style. A lone unmatched quote is reported as an isolated-quote warning instead. The constructor
' fixes the "wrong" opening and closing characters from Options.Lang, so an existing instance
' keeps the language it was built with. Description, by contrast, reads Options.Lang each time it
' is accessed. Parse collects candidate ranges through FindAllAssociations and lets isError decide
' which ones become QuotesLanguageWarning entries.
Imports System.ComponentModel
Imports LorviLin.Common.CharacterManipulation

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker for quotes surrounded by the bad language-dependent quote symbol
    ''' </summary>
    Public Class QuotesLanguageChecker
        Inherits TextCheckerBase

        ''' <summary>
        ''' Set only in the constructor. It is the opening mark that counts as wrong for the current
        ''' language.
        ''' </summary>
        Private ReadOnly _wrongOpeningQuoteChar As Char

        ''' <summary>
        ''' Set only in the constructor. It is the closing mark that counts as wrong; it is checked
        ''' separately from the opening one.
        ''' </summary>
        Private ReadOnly _wrongClosingQuoteChar As Char

        ''' <inheritdoc />
        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.QuotesLanguage
        End Function

        ''' <inheritdoc />
        Friend Overrides Function GetDescription() As String
            Return Description
        End Function

        ''' <summary>
        ''' Correction description in UI (static property for test purposes)
        ''' </summary>
        Public Shared ReadOnly Property Description As String
            Get
                ' An unsupported language throws InvalidEnumArgumentException instead of falling
                ' back to a default text.
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.QuotesLanguageFr
                    Case Common.Language.SupportedLanguages.English
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.QuotesLanguageEn
                    Case Else
                        Throw New InvalidEnumArgumentException(NameOf(Options.Lang))
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Friend Sub New()
            Select Case Options.Lang
                Case Common.Language.SupportedLanguages.French
                    ' French treats the ChrW(&H201C)/ChrW(&H201D) pair as wrong, and English
                    ' treats « » as wrong. Each language therefore rejects the other's style.
                    _wrongOpeningQuoteChar = ChrW(&H201C)
                    _wrongClosingQuoteChar = ChrW(&H201D)

                Case Common.Language.SupportedLanguages.English
                    _wrongOpeningQuoteChar = "«"c
                    _wrongClosingQuoteChar = "»"c

                Case Else
                    Throw New InvalidEnumArgumentException(NameOf(Options.Lang))
            End Select
        End Sub

        ''' <inheritdoc />
        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            ' Empty text gives NoError, so nothing is reported.
            If rng.Text Is Nothing Then Return CheckResult.NoError

            ' A one-character range is an unmatched quote. It is an error if it is a quotation
            ' mark; any other single character is UnexpectedBehaviour.
            If rng.Text.Length = 1 Then
                ' Sanity check: Only quotes of different kind here
                If ConstCharacters.IsAQuotationMark(rng.Text(0)) Then Return CheckResult.ErrorDetected
                Return CheckResult.UnexpectedBehaviour
            End If

            ' Both ends must be quotation marks in the right direction, otherwise the range is
            ' UnexpectedBehaviour rather than an error.
            If Not ConstCharacters.IsAnOpeningQuotationMark(rng.Text(0)) OrElse Not ConstCharacters.IsAClosingQuotationMark(rng.Text(rng.Text.Count() - 1)) Then Return CheckResult.UnexpectedBehaviour
            ' Either end being wrong is enough. For example, in English a range running from « to
            ' ChrW(&H201D) fails here because of its first character.
            If rng.Text(0) = _wrongOpeningQuoteChar Then Return CheckResult.ErrorDetected
            If rng.Text(rng.Text.Count() - 1) = _wrongClosingQuoteChar Then Return CheckResult.ErrorDetected

            Return CheckResult.NoError
        End Function


        ''' <inheritdoc />
        Friend Overrides Function Parse(r As WordRangeWrapper) As List(Of Warnings.IWarning)
            ' Both languages' marks are searched, so correct and wrong pairs are both found.
            ' isError then filters them by language.
            Dim openingQuotes As New List(Of String)() From {ChrW(&H201C), "«"}
            Dim closingQuotes As New List(Of String)() From {ChrW(&H201D), "»"}

            Dim foundWarnings As New List(Of IWarning)()
            For Each foundRange In r.FindAllAssociations(openingQuotes, closingQuotes)
                ' An isolated quote gets its own IsolatedQuoteChecker instead of this checker, so
                ' it is reported under that checker's name.
                If foundRange.Text.Length = 1 AndAlso Not foundRange.HasFields Then
                    foundWarnings.Add(New IsolatedQuoteWarning(New IsolatedQuoteChecker, foundRange))
                ElseIf isError(foundRange) = CheckResult.ErrorDetected Then
                    ' The current Options.Lang is passed along with the range.
                    foundWarnings.Add(New QuotesLanguageWarning(Me, foundRange, Options.Lang))
                End If
            Next
            Return foundWarnings
        End Function
    End Class
End Namespace
