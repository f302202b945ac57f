' A warning for a quote that has no partner. The constructor computes the corrected text and then
' refreshes the contexts; an ErrorDetected result proposes deleting the whole range.
Imports LorviLin.Common.CharacterManipulation

Namespace WordToolbox.SmartCheck.Warnings

Friend Class IsolatedQuoteWarning
    Inherits FixableTextWarningBase

    Public Sub New(check As IChecker, rng As WordRangeWrapper)
        MyBase.New(check, rng)

        ComputeCorrectText()

        UpdateContext()
        UpdateCorrectTextContext()
    End Sub

    Friend Overrides ReadOnly Property Name As String
        Get
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.IsolatedQuote
        End Get
    End Property

    ''' <summary>
    ''' Computes the correction for a quote that has no partner.
    ''' </summary>
    Protected Overrides Function ComputeCorrectText() As CheckResult
        Dim result As CheckResult = Checker.isError(RangeWrapper)
        If result = CheckResult.NoError Then
            CorrectText = RangeWrapper.Text
        ElseIf result = CheckResult.ErrorDetected Then
            ' An empty replacement removes the isolated quote from the text.
            CorrectText = ""
        End If
        Return result
    End Function

End Class

End Namespace
