Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' A SmartCheck rule. Parse finds the rule's warnings in a range; isError judges one range
    ''' (the warnings call it again to compute their fix). The checkers to run come from
    ''' Options.GetCheckList.
    ''' </summary>
    Public MustInherit Class IChecker
        Friend MustOverride Function GetName() As String
        Friend MustOverride Function GetDescription() As String
        Friend MustOverride Function isError(rng As WordRangeWrapper) As CheckResult
        Friend MustOverride Function Parse(rng As WordRangeWrapper) As List(Of IWarning)
    End Class
End Namespace
