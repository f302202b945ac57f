' A warning whose correction collapses a flagged double space into one standard space. The
' constructor computes the correction before refreshing the contexts.
Namespace WordToolbox.SmartCheck.Warnings
Friend Class DoubleSpaceWarning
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
            ' The whole flagged range becomes a single regular space, whatever it held.
            CorrectText = " "
        End If
        Return result
    End Function

End Class
End Namespace
