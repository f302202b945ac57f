Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc />
    ''' <summary>
    ''' Checker base class for punctuation marks which can be surrounded by certain character
    ''' </summary>
    Public MustInherit Class PunctuationCheckerCharBeforeAndAfter
        Inherits PunctuationChecker

        ''' <inheritdocs />
        Protected Overrides Sub ExpandToFixRange(ByRef r As WordRangeWrapper)
            ' Takes one character on each side, giving the three-character text that isError
            ' expects.
            r.Enlarge(1, 1)
        End Sub

        ''' <inheritdocs />
        Protected Overrides Function Create(r As WordRangeWrapper) As FixableTextWarningBase
            ' Both expected kinds must be non-Nothing, or .Value throws InvalidOperationException.
            Return New CharBeforeAndAfterWarning(Me, r, ExpectedPrecedingCharacter.Value, ExpectedFollowingCharacter.Value)
        End Function
    End Class
End Namespace
