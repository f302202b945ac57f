Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Base checker class for punctuation marks for which only a standard space is allowed after
    ''' </summary>
    Friend MustInherit Class StandardSpaceAfterChecker
        Inherits PunctuationChecker

        ''' <inheritdoc />
        Protected Overrides ReadOnly Property ExpectedPrecedingCharacter As PossibleSurroundingCharacter?
            Get
                ' Nothing means no preceding character is read, so the checked text is two
                ' characters: the sign, then the next one.
                Return Nothing
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides ReadOnly Property ExpectedFollowingCharacter As PossibleSurroundingCharacter?
            Get
                Return PossibleSurroundingCharacter.StandardSpace
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides Sub ExpandToFixRange(ByRef r As WordRangeWrapper)
            ' One character after the sign, matching the two-character length that isError
            ' expects.
            r.Enlarge(0, 1)
        End Sub
    End Class

    ''' <summary>
    ''' Base checker class for punctuation marks for which only a standard space is allowed before
    ''' </summary>
    Friend MustInherit Class StandardSpaceBeforeChecker
        Inherits PunctuationChecker

        ''' <inheritdoc />
        Protected Overrides ReadOnly Property ExpectedFollowingCharacter As PossibleSurroundingCharacter?
            Get
                Return Nothing
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides ReadOnly Property ExpectedPrecedingCharacter As PossibleSurroundingCharacter?
            Get
                ' Only the preceding character is checked, so the text is the previous character
                ' then the sign.
                Return PossibleSurroundingCharacter.StandardSpace
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides Sub ExpandToFixRange(ByRef r As WordRangeWrapper)
            ' One character before the sign only.
            r.Enlarge(1, 0)
        End Sub
    End Class
End Namespace
