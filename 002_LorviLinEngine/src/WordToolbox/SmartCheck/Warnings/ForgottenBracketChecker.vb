' Reports bracket associations of "[" with "]" as UnsolvableWarning entries. Parse keeps only
' results whose text is longer than one character, so single-character results produce nothing.
' isError is not consulted there and answers ErrorDetected for any range.
Imports LorviLin.Common.Language

Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TextCheckerBase"/>
    ''' <summary>
    ''' Check for brackets alone (opened and not closed in a paragraph).
    ''' </summary>
    Friend Class ForgottenBracketChecker
        Inherits TextCheckerBase

        Friend Overrides Function GetName() As String
            Return Messages.Instance.SmartCheck.WarningName.ForgottenBracket
        End Function

        Friend Overrides Function GetDescription() As String
            Return Messages.Instance.SmartCheck.WarningDescription.ForgottenBracket
        End Function

        Friend Overrides Function isError(rng As WordRangeWrapper) As CheckResult
            Return CheckResult.ErrorDetected
        End Function

        Friend Overrides Function Parse(r As WordRangeWrapper) As List(Of IWarning)
            Dim lst As New List(Of IWarning)
            For Each rng In r.FindAllAssociations(New List(Of String) From {"["}, New List(Of String) From {"]"})
                If rng.Text.Length > 1 Then
                    lst.Add(New UnsolvableWarning(Me, rng))
                End If
            Next
            Return lst
        End Function
    End Class
End Namespace
