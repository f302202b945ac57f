Imports System.Linq
Imports LorviLin.Common.CharacterManipulation

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker base class for punctuation marks which can be surrounded by certain types of white spaces
    ''' </summary>
    Public MustInherit Class PunctuationChecker
        Inherits TextCheckerBase

        ''' <summary>
        ''' White space allowed before the punctuation sign - Nothing does mean that nothing can be present
        ''' </summary>
        Protected MustOverride ReadOnly Property ExpectedPrecedingCharacter As PossibleSurroundingCharacter?

        ''' <summary>
        ''' White space allowed after the punctuation sign - Nothing does mean that nothing can be present
        ''' </summary>
        Protected MustOverride ReadOnly Property ExpectedFollowingCharacter As PossibleSurroundingCharacter?

        ''' <summary>
        ''' Punctuation sign expected before vs after
        ''' </summary>
        Protected MustOverride ReadOnly Property PunctuationSign As Char

        ''' <summary>
        ''' Factory to build the warning by the productor (Template method pattern)
        ''' </summary>
        ''' <param name="r">Range with potential error which is the one displayed in the UI</param>
        ''' <returns>Warning to be added</returns>
        Protected MustOverride Function Create(r As WordRangeWrapper) As FixableTextWarningBase

        ''' <summary>
        ''' Since PunctuationChecker uses the "Find" method, it is needed to expand to "fix range" before being able to be provide
        ''' </summary>
        ''' <param name="r">Range for which to compute the fix range based on the found punctuation sign</param>
        Protected MustOverride Sub ExpandToFixRange(ByRef r As WordRangeWrapper)

        ''' <inheritdocs />
        Friend Overrides Function Parse(r As WordRangeWrapper) As List(Of Warnings.IWarning)
            ' Each hit is only the bare sign, so it is enlarged before being checked.
            Dim wrngs As New List(Of IWarning)()
            For Each foundRange In r.FindAll(PunctuationSign.ToString(), False)
                ' This must run before isError, which rejects any text whose length differs from
                ' GetExpectedLength.
                ExpandToFixRange(foundRange)

                ' Only ErrorDetected creates a warning. NoError and UnexpectedBehaviour (for
                ' example a length mismatch) are dropped without notice.
                If isError(foundRange) = CheckResult.ErrorDetected Then
                    ' Ranges that contain fields are never reported, even with wrong spacing.
                    If Not foundRange.HasFields Then
                        wrngs.Add(Create(foundRange))
                    End If
                End If
            Next

            Return wrngs
        End Function

        ''' <summary>
        ''' Any character in WhitespaceExceptSpaceAndNonBreakingSpace is accepted, whatever kind of
        ''' character is expected.
        ''' </summary>
        Private Function IsAllowedCharacter(ch As Char, expectedChar As PossibleSurroundingCharacter) As CheckResult
            ' If the character is 100% ok, move right along... Nothing to do here!
            If ConstCharacters.WhitespaceExceptSpaceAndNonBreakingSpace.Contains(ch) Then Return CheckResult.NoError

            ' An expected kind that no case matches falls through to ErrorDetected.
            Select Case expectedChar
                Case PossibleSurroundingCharacter.NonBreakingSpace
                    ' For a non break space, it has to be a non break space
                    If ch = ConstCharacters.NonBreakingSpace Then Return CheckResult.NoError
                Case PossibleSurroundingCharacter.NotASpace
                    ' For a no space, it has to be a non-space character (nbsp are OK here)
                    If ch <> ConstCharacters.StandardSpace AndAlso ch <> ConstCharacters.NonBreakingSpace Then Return CheckResult.NoError
                Case PossibleSurroundingCharacter.StandardSpace
                    ' For a standard space, it can be a standard space or a Non breaking one
                    If ch = ConstCharacters.StandardSpace OrElse ch = ConstCharacters.NonBreakingSpace Then Return CheckResult.NoError
            End Select

            Return CheckResult.ErrorDetected
        End Function


        ''' <summary>
        ''' Check if the autocorrect option detects errors
        ''' </summary>
        ''' <param name="rng">A word range</param>
        ''' <returns>An error related to the range</returns>
        Friend Overrides Function isError(ByVal rng As WordRangeWrapper) As CheckResult
            Dim sAutocorrect As String = rng.Text

            ' The length check below guarantees that the indexes read by GetPunctuationChar,
            ' GetCharBefore and GetCharAfter are in range.
            If sAutocorrect Is Nothing Then
                'If the text is empty imo we dont have to concern with the punctuation mark
                Return CheckResult.NoError
            End If

            ' Check length consistency
            If sAutocorrect.Length <> GetExpectedLength() Then
                ' With a wrong length the characters would be read at the wrong positions, so the
                ' range is reported as unexpected rather than as an error.
                Return CheckResult.UnexpectedBehaviour
            End If

            ' Check punctuation char
            Dim punctuationChar As Char = GetPunctuationChar(sAutocorrect)

            ' With both neighbours expected the text is before, sign, after (indexes 0, 1, 2).
            ' With only one expected it is two characters, and the missing side is Nothing.
            Dim charBefore As Char? = GetCharBefore(sAutocorrect)
            Dim charAfter As Char? = GetCharAfter(sAutocorrect)

            ' The enlarged range must still hold the sign at the computed position.
            If punctuationChar <> PunctuationSign Then
                Return CheckResult.UnexpectedBehaviour
            End If

            ' The spacing is only judged between letters, digits, spaces or line ends, and a
            ' missing neighbour counts as such. Two digits around the sign, as in "1?2", are
            ' always accepted.
            If Not IsSurroundedByNormalText(charBefore, charAfter) OrElse IsSurroundedByDigits(charBefore, charAfter) Then
                Return CheckResult.NoError
            End If

            ' Example in French: "oui? " gives the range "i? ". The 'i' is not a non-breaking
            ' space, so ErrorDetected is returned.
            If IsAllowed(charBefore, ExpectedPrecedingCharacter) AndAlso IsAllowed(charAfter, ExpectedFollowingCharacter) Then
                Return CheckResult.NoError
            End If

            Return CheckResult.ErrorDetected
        End Function

        ''' <summary>
        ''' One for the sign plus one per expected neighbour. That is 3 for
        ''' TwoPartCharPunctuationChecker and 2 for the standard space checkers.
        ''' </summary>
        Private Function GetExpectedLength() As Integer
            Dim expectedLength As Integer = 1

            If ExpectedFollowingCharacter.HasValue Then expectedLength += 1
            If ExpectedPrecedingCharacter.HasValue Then expectedLength += 1

            Return expectedLength
        End Function

        ''' <summary>
        ''' Callers must have checked the length first.
        ''' </summary>
        Private Function GetPunctuationChar(text As String) As Char
            ' If there is a preceding character expected, then it is at the second position. Else, it is the first char...
            Return If(ExpectedPrecedingCharacter.HasValue, text(1), text(0))
        End Function

        Private Function GetCharBefore(text As String) As Char?
            Return If(ExpectedPrecedingCharacter.HasValue, CType(text(0), Char?), Nothing)
        End Function

        ''' <summary>
        ''' Returns Nothing when no following character is expected, and IsAllowed treats Nothing as
        ''' allowed.
        ''' </summary>
        Private Function GetCharAfter(text As String) As Char?
            If ExpectedFollowingCharacter.HasValue AndAlso ExpectedPrecedingCharacter.HasValue Then Return text(2)
            If ExpectedFollowingCharacter.HasValue AndAlso Not ExpectedPrecedingCharacter.HasValue Then Return text(1)
            Return Nothing
        End Function

        Private Shared Function IsSurroundedByNormalText(charBefore As Char?, charAfter As Char?) As Boolean
            Return IsNormalText(charBefore) AndAlso IsNormalText(charAfter)
        End Function

        Private Shared Function IsNormalText(character As Char?) As Boolean
            Return Not character.HasValue OrElse ConstCharacters.IsAlphanumericalOrSpaceOrEndOfLine(character.Value)
        End Function

        Private Shared Function IsSurroundedByDigits(charBefore As Char?, charAfter As Char?) As Boolean
            Return charBefore.HasValue AndAlso charAfter.HasValue AndAlso [Char].IsDigit(charBefore.Value) AndAlso [Char].IsDigit(charAfter.Value)
        End Function

        ''' <summary>
        ''' A character only has a value when the matching expected property has one, so
        ''' expectedCharacter.Value is never read on Nothing.
        ''' </summary>
        Private Function IsAllowed(character As Char?, expectedCharacter As PossibleSurroundingCharacter?) As Boolean
            Return Not character.HasValue OrElse IsAllowedCharacter(character.Value, expectedCharacter.Value) = CheckResult.NoError
        End Function
    End Class
End Namespace
