' Computes the replacement text for a space-before warning from the checker's verdict on the
' wrapped range. It replaces the separator before the range's second character with the space kind
' chosen in the settings.
Namespace WordToolbox.SmartCheck.Warnings
    Class StandardSpaceBeforeWarning
        Inherits FixableTextWarningBase

        Friend Sub New(ByVal check As IChecker, ByVal rng As WordRangeWrapper)
            MyBase.New(check, rng)
            ComputeCorrectText()
            UpdateContext()
            UpdateCorrectTextContext()
        End Sub

        Protected Overrides Function ComputeCorrectText() As CheckResult
            Dim res = Checker.isError(RangeWrapper)
            If res = CheckResult.NoError Then
                CorrectText = RangeWrapper.Text
            ElseIf res = CheckResult.ErrorDetected Then
                ' With an error detected, the range text must hold at least two characters.
                Dim firstCharHere = RangeWrapper.Text(0)
                Dim secondCharHere = RangeWrapper.Text(1)

                Dim newFirstChars As String = ""
                Select Case Settings.SmartCheckPossibleSurroundingCharacter
                    Case PossibleSurroundingCharacter.NonBreakingSpace
                        ' For example, " :" becomes a non-breaking space plus ":", while "a:"
                        ' becomes "a", a non-breaking space, then ":".
                        If firstCharHere <> ChrW(Keys.Space) Then
                            newFirstChars += firstCharHere
                        End If
                        newFirstChars += ChrW(160)
                    Case PossibleSurroundingCharacter.StandardSpace
                        If firstCharHere <> ChrW(160) Then
                            newFirstChars += firstCharHere
                        End If
                        newFirstChars += ChrW(Keys.Space)
                End Select
                newFirstChars += secondCharHere
                CorrectText = newFirstChars
            End If
            ' For any other result, CorrectText keeps its previous value.
            Return res
        End Function


    End Class
End Namespace
