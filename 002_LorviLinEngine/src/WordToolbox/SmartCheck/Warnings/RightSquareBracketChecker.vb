Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker for missing spaces before right square brackets
    ''' </summary>
    Friend Class RightSquareBracketChecker
        Inherits StandardSpaceAfterChecker

        ''' <inheritdoc />
        ''' <summary>
        ''' Punctuation sign expected before vs after
        ''' </summary>
        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                ' "[a]b" is reported and "[a] b" passes.
                Return "]"c
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides Function Create(r As WordRangeWrapper) As FixableTextWarningBase
            ' Same warning type as the right parenthesis, since the rule is the same.
            Return New StandardSpaceAfterWarning(Me, r)
        End Function

        ''' <inheritdoc />
        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.RightSquareBracket
        End Function

        ''' <inheritdoc />
        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.RightSquareBracket
        End Function
    End Class
End Namespace
