' Replaces the outer quotation marks of a quoted range with those of French or English.
' FindFixTextAndPositions decides how many characters to drop at each end and what to put in their
' place. ComputeCorrectText uses it to build a preview, and Fix uses it to change the document.
' The constructor stores the language before calling ComputeCorrectText, which reads it.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Common.CharacterManipulation
Namespace WordToolbox.SmartCheck.Warnings
Partial Friend Class QuotesLanguageWarning
    Inherits FixableTextWarningBase

    Private ReadOnly _lang As SupportedLanguages

    Public Sub New(ByVal check As IChecker, ByVal rng As WordRangeWrapper, ByVal lang As SupportedLanguages)
        MyBase.New(check, rng)
        _lang = lang
        ComputeCorrectText()
        UpdateContext()
        UpdateCorrectTextContext()
    End Sub

    Friend Overrides ReadOnly Property Name As String
        Get
            Return Messages.Instance.SmartCheck.WarningName.QuotesLanguage
        End Get
    End Property

    ''' <summary>
    ''' Rechecks the range first, so a range that is already correct is left alone, and
    ''' fixParameters is ignored. The status and contexts are refreshed whatever the check returned.
    ''' </summary>
    Friend Overrides Sub Fix(ByVal fixParameters As Object)
        Dim result As CheckResult = Checker.isError(RangeWrapper)
        If result = CheckResult.ErrorDetected Then
            Dim offsetStart As Integer = 0
            Dim offsetEnd As Integer = 0
            Dim fixTextStart As String = ""
            Dim fixTextEnd As String = ""
            FindFixTextAndPositions(offsetStart, offsetEnd, fixTextStart, fixTextEnd)
            RangeWrapper.ReplaceAtStart(offsetStart, fixTextStart)
            RangeWrapper.ReplaceAtTheEnd(offsetEnd, fixTextEnd)
            result = CheckResult.NoError
        End If
        _Status = result
        UpdateContext()
        UpdateCorrectTextContext()
    End Sub

    ''' <summary>
    ''' Builds the preview by keeping the text between the dropped ends and wrapping it in the new
    ''' quotes, without touching the document.
    ''' </summary>
    Protected Overrides Function ComputeCorrectText() As CheckResult
        Dim result As CheckResult = Checker.isError(RangeWrapper)
        If result = CheckResult.NoError Then
            CorrectText = RangeWrapper.Text
        ElseIf result = CheckResult.ErrorDetected Then
            Dim offsetStart As Integer = 0
            Dim offsetEnd As Integer = 0
            Dim fixTextStart As String = ""
            Dim fixTextEnd As String = ""
            Dim currentText As String = RangeWrapper.Text
            FindFixTextAndPositions(offsetStart, offsetEnd, fixTextStart, fixTextEnd)
            CorrectText = fixTextStart & currentText.Substring(offsetStart, currentText.Length - offsetStart - offsetEnd) &
                          fixTextEnd
        End If
        Return result
    End Function

    ''' <summary>
    ''' The offsets count the characters dropped at each end: 1 for the quote alone, 2 when a space
    ''' sits just inside it. Reading Chars(1) and Length - 2 requires at least two characters.
    ''' </summary>
    Private Sub FindFixTextAndPositions(ByRef offsetStart As Integer, ByRef offsetEnd As Integer,
                                        ByRef fixTextStart As String, ByRef fixTextEnd As String)
        Select Case _lang
            Case SupportedLanguages.French
                ' French keeps an existing non-breaking space inside each guillemet, or adds one.
                ' Example: a quote, "abc", quote gives offsets 1 and 1, a start of "«" plus NBSP
                ' and an end of NBSP plus "»".
                offsetStart = 1
                fixTextStart = $"«"
                If RangeWrapper.Text.Chars(1) <> ConstCharacters.NonBreakingSpace Then
                    fixTextStart &= ConstCharacters.NonBreakingSpace
                End If
                If RangeWrapper.Text.Chars(1) = " "c Then offsetStart = 2
                offsetEnd = 1
                fixTextEnd = $"»"
                If RangeWrapper.Text.Chars(RangeWrapper.Text.Length - 2) <> ConstCharacters.NonBreakingSpace Then
                    fixTextEnd = ConstCharacters.NonBreakingSpace & fixTextEnd
                End If
                If RangeWrapper.Text.Chars(RangeWrapper.Text.Length - 2) = " "c Then offsetEnd = 2

            Case SupportedLanguages.English
                ' English drops any inner space, regular or non-breaking, and uses curly double
                ' quotes. Example: a quote, " abc ", quote gives offsets 2 and 2 and the result
                ' “abc”.
                offsetStart = 1
                fixTextStart = ChrW(&H201C)
                If RangeWrapper.Text.Chars(1) = ConstCharacters.NonBreakingSpace OrElse
                   RangeWrapper.Text.Chars(1) = " "c Then offsetStart = 2
                offsetEnd = 1
                fixTextEnd = ChrW(&H201D)
                If RangeWrapper.Text.Chars(RangeWrapper.Text.Length - 2) = ConstCharacters.NonBreakingSpace OrElse
                   RangeWrapper.Text.Chars(RangeWrapper.Text.Length - 2) = " "c Then offsetEnd = 2
            Case Else
                Throw New InvalidEnumArgumentException(NameOf(_lang))
        End Select
    End Sub

End Class
End Namespace
