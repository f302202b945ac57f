' Turns every span that FindHighlightedText returns into an UnsolvableWarning. Parse neither calls
' isError nor skips ranges with fields, and isError answers ErrorDetected for any range.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TextCheckerBase"/>
    ''' <summary>
    ''' Check for highlighted text.
    ''' </summary>
    Friend Class HighlightedTextChecker
        Inherits TextCheckerBase

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.HighlightedText
        End Function

        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.HighlightedText
        End Function

        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            Return CheckResult.ErrorDetected
        End Function

        Friend Overrides Function Parse(r As WordRangeWrapper) As List(Of IWarning)
            Dim lst As New List(Of IWarning)
            ' Each result becomes its own warning, so an empty list means no highlighted text was
            ' found in r.
            For Each rng In r.FindHighlightedText()
                lst.Add(New UnsolvableWarning(Me, rng))
            Next
            Return lst
        End Function
    End Class

End Namespace
