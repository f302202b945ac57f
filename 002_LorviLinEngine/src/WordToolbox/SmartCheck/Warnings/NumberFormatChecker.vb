' Validates numbers against the digit grouping and decimal format of the current language. The
' constructor builds a single regex from Options.Lang. Parse then takes each range from
' FindFormattedNumbers and skips any range with fields. When isError finds the text does not
' match, Parse reports a NumberFormatWarning that carries the language.
Imports System.Text.RegularExpressions

Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TextCheckerBase"/>
    ''' <summary>
    ''' Check for number formats (unexpected spaces in numbers).
    ''' </summary>
    Public Class NumberFormatChecker
        Inherits TextCheckerBase


        ''' <summary>
        ''' Built once in the constructor, so a change of Options.Lang only takes effect in a newly
        ''' created checker.
        ''' </summary>
        Private ReadOnly _checkingRegex As Regex

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.NumberFormat
        End Function

        Friend Overrides Function GetDescription() As String
            Return Description
        End Function

        Public Shared ReadOnly Property Description As String
            Get
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        ' French gets a sample with space grouping and a decimal comma; every
                        ' other language falls through to the comma-grouped, dot-decimal sample.
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.NumberFormat & "1 234 567,89"
                End Select
                Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.NumberFormat & "1,234,567.89"
            End Get
        End Property

        Friend Sub New()
            Dim nonBreakingSpaceOrSpaceRegex = ""
            Dim comaOrDotRegex = ""
            Select Case Options.Lang
                Case Common.Language.SupportedLanguages.French
                    nonBreakingSpaceOrSpaceRegex = "[\u00a0 ]"
                    comaOrDotRegex = ","
                Case Common.Language.SupportedLanguages.English
                    nonBreakingSpaceOrSpaceRegex = ","
                    comaOrDotRegex = "\."
            End Select
            ' IgnorePatternWhitespace drops the spaces in the pattern, but the space inside the
            ' character class stays literal. English "1,234,567.89" matches as 1, then ,234 and
            ' ,567, then .89. "1234" fails because the digit after the first group of three has no
            ' separator before it.
            Dim checkingRegexString = "^\d{1,3} (" & nonBreakingSpaceOrSpaceRegex & "\d{3} )* (" & comaOrDotRegex & "\d+ )?$"
            _checkingRegex = New Regex(checkingRegexString, RegexOptions.IgnorePatternWhitespace)
        End Sub

        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            If rng.Text Is Nothing Then
                Return CheckResult.NoError
            End If

            Dim txt = rng.Text
            ' The pattern is anchored at both ends, so any text that is not entirely well formed,
            ' such as "12 34" in English, is reported.
            If _checkingRegex.IsMatch(txt) Then
                Return CheckResult.NoError
            End If

            Return CheckResult.ErrorDetected
        End Function

        Friend Overrides Function Parse(r As WordRangeWrapper) As List(Of IWarning)
            Dim lst As New List(Of IWarning)
            For Each rng In r.FindFormattedNumbers()
                If Not rng.HasFields Then
                    Select Case isError(rng)
                        Case CheckResult.ErrorDetected
                            lst.Add(New NumberFormatWarning(Me, rng, Options.Lang))
                        Case CheckResult.UnexpectedBehaviour
                            lst.Add(New UnsolvableWarning(Me, rng))
                    End Select
                End If
            Next
            Return lst
        End Function
    End Class
End Namespace
