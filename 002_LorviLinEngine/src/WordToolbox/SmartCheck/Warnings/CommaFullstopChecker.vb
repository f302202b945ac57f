' Fixes the surrounding rules shared by the comma and full-stop checks, while each subclass
' supplies the sign. The sign must follow a non-space character and be followed by a standard
' space. For example, "word, next" fits these rules and "word ,next" does not.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="PunctuationCheckerCharBeforeAndAfter"/>
    ''' <summary>
    ''' Check for unexpected characters before and after commas/fullstop.
    ''' </summary>
    Friend MustInherit Class CommaFullstopChecker
        Inherits PunctuationCheckerCharBeforeAndAfter

        Protected Overrides ReadOnly Property ExpectedPrecedingCharacter As PossibleSurroundingCharacter?
            Get
                Return PossibleSurroundingCharacter.NotASpace
            End Get
        End Property

        Protected Overrides ReadOnly Property ExpectedFollowingCharacter As PossibleSurroundingCharacter?
            Get
                Return PossibleSurroundingCharacter.StandardSpace
            End Get
        End Property

    End Class
End Namespace
