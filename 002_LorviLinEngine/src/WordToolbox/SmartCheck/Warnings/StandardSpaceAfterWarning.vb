' A warning whose correction puts a regular space after the first character of the flagged range.
' The constructor computes the correction and then refreshes the contexts.
Imports LorviLin.Engine.WordToolbox.SmartCheck
Imports LorviLin.Common.CharacterManipulation

Namespace WordToolbox.SmartCheck.Warnings

Friend Class StandardSpaceAfterWarning
    Inherits FixableTextWarningBase

    Friend Sub New(check As IChecker, rng As WordRangeWrapper)
        MyBase.New(check, rng)

        ComputeCorrectText()

        UpdateContext()
        UpdateCorrectTextContext()
    End Sub

    Protected Overrides Function ComputeCorrectText() As CheckResult
        Dim result As CheckResult = Checker.isError(RangeWrapper)
        If result = CheckResult.NoError Then
            CorrectText = RangeWrapper.Text
        ElseIf result = CheckResult.ErrorDetected Then
            ' Reads two characters. The first is kept, a regular space follows it, and then the
            ' second follows unless it is a non-breaking space, which the regular space replaces.
            ' Example: ",x" becomes ", x", and "," followed by NBSP becomes ", ".
            Dim correctedText As String = RangeWrapper.Text.Chars(0)
            Dim followingChar As Char = RangeWrapper.Text.Chars(1)
            Select Case PossibleSurroundingCharacter.StandardSpace
                Case PossibleSurroundingCharacter.NonBreakingSpace
                    correctedText += ConstCharacters.NonBreakingSpace
                    If followingChar <> " "c Then
                        correctedText += followingChar
                    End If
                Case PossibleSurroundingCharacter.StandardSpace
                    correctedText += " "
                    If followingChar <> ConstCharacters.NonBreakingSpace Then
                        correctedText += followingChar
                    End If
            End Select
            CorrectText = correctedText
        End If
        Return result
    End Function
End Class
End Namespace
