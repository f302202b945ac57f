' Builds the corrected text for a three-character range: a preceding character, a punctuation mark
' and a following character. Each neighbour is expected to be a non-breaking space, a standard
' space or no space. The constructor records both expectations before calling ComputeCorrectText,
' and only afterwards refreshes the context texts, so they see the new CorrectText. Only an
' ErrorDetected result rewrites the text; NoError copies the range unchanged.
Imports LorviLin.Engine.WordToolbox.SmartCheck
Imports LorviLin.Common.CharacterManipulation

Namespace WordToolbox.SmartCheck.Warnings

Partial Friend Class CharBeforeAndAfterWarning
    Inherits FixableTextWarningBase

    ''' <summary>
    ''' Expected character before and after the punctuation mark. These fields are read only by
    ''' ComputeCorrectText.
    ''' </summary>
    Private ReadOnly _expectedPrecedingChar As PossibleSurroundingCharacter
    Private ReadOnly _expectedFollowingChar As PossibleSurroundingCharacter

    Friend Sub New(check As PunctuationChecker, rng As WordRangeWrapper, precedingChar As PossibleSurroundingCharacter, followingChar As PossibleSurroundingCharacter)
        MyBase.New(DirectCast(check, IChecker), rng)
        _expectedPrecedingChar = precedingChar
        _expectedFollowingChar = followingChar

        ComputeCorrectText()

        UpdateContext()
        UpdateCorrectTextContext()
    End Sub

    Protected Overrides Function ComputeCorrectText() As CheckResult
        Dim result As CheckResult = Checker.isError(RangeWrapper)
        If result = CheckResult.NoError Then
            CorrectText = RangeWrapper.Text
        ElseIf result = CheckResult.ErrorDetected Then
            ' Indexes 0 to 2 assume the checker flagged a range of at least three characters.
            Dim precedingChar As Char = RangeWrapper.Text.Chars(0)
            Dim punctuationChar As Char = RangeWrapper.Text.Chars(1)
            Dim followingChar As Char = RangeWrapper.Text.Chars(2)
            Dim correctedText As String = ""
            ' A space of the wrong kind is swapped for the expected one. A non-space neighbour is
            ' kept, and the expected space is inserted between it and the mark. NotASpace drops
            ' any space. Example: " ;x" with NonBreakingSpace expected before and StandardSpace
            ' after gives NBSP, ";", " ", "x".
            Select Case _expectedPrecedingChar
                Case PossibleSurroundingCharacter.NonBreakingSpace
                    If precedingChar <> " "c Then
                        correctedText += precedingChar
                    End If
                    If precedingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += ConstCharacters.NonBreakingSpace
                    End If
                Case PossibleSurroundingCharacter.StandardSpace
                    If precedingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += precedingChar
                    End If
                    If precedingChar <> " "c Then
                        correctedText += " "
                    End If
                Case PossibleSurroundingCharacter.NotASpace
                    If precedingChar <> " "c AndAlso precedingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += precedingChar
                    End If
            End Select
            correctedText += punctuationChar
            Select Case _expectedFollowingChar
                Case PossibleSurroundingCharacter.NonBreakingSpace
                    If followingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += ConstCharacters.NonBreakingSpace
                    End If
                    If followingChar <> " "c Then
                        correctedText += followingChar
                    End If
                Case PossibleSurroundingCharacter.StandardSpace
                    If followingChar <> " "c Then
                        correctedText += " "
                    End If
                    If followingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += followingChar
                    End If
                Case PossibleSurroundingCharacter.NotASpace
                    If followingChar <> " "c AndAlso followingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += followingChar
                    End If
            End Select
            CorrectText = correctedText
        End If
        ' Any other result leaves CorrectText as it was and is only passed back to the caller.
        Return result
    End Function

End Class
End Namespace
