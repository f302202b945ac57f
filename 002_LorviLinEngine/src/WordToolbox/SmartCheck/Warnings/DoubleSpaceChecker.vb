' Finds runs of exactly two spaces and turns each one into a DoubleSpaceWarning. Parse gathers
' every two-space match, skips ranges that contain fields, and keeps only the matches that isError
' marks as ErrorDetected.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TextCheckerBase"/>
    ''' <summary>
    ''' Check for double spaces.
    ''' </summary>
    Friend Class DoubleSpaceChecker
        Inherits TextCheckerBase

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.DoubleSpace
        End Function

        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.DoubleSpace
        End Function

        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            ' Only a range whose text is exactly two spaces is examined; any other text, including
            ' null, counts as no error.
            If rng.Text Is Nothing OrElse rng.Text <> "  " Then
                Return CheckResult.NoError
            End If

            ' A match at either end of the document returns UnexpectedBehaviour before the
            ' neighbour checks run, and Parse adds no warning for it. A run of three spaces is
            ' never reported, because each two-space match in it has a space beside it.
            If rng.IsAtBeginningOfDocument OrElse rng.IsAtEndOfDocument Then
                Return CheckResult.UnexpectedBehaviour
            End If

            If rng.CharBeforeEquals(" "c) OrElse rng.CharAfterEquals(" "c) Then ' means we are in the middle of more than two spaces consecutive
                Return CheckResult.NoError
            End If
            Return CheckResult.ErrorDetected
        End Function

        Friend Overrides Function Parse(rng As WordRangeWrapper) As List(Of IWarning)
            Dim lst As New List(Of IWarning)
            For Each matched In rng.FindAll("  ", False)
                If isError(matched) = CheckResult.ErrorDetected AndAlso Not matched.HasFields Then
                    lst.Add(New DoubleSpaceWarning(Me, matched))
                End If
            Next
            Return lst
        End Function

    End Class
End Namespace
