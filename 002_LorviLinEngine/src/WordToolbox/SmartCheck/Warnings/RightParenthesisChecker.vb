Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker for missing spaces before right parenthesis
    ''' </summary>
    Friend Class RightParenthesisChecker
        Inherits StandardSpaceAfterChecker

        ''' <inheritdoc />
        ''' <summary>
        ''' Punctuation sign expected before vs after
        ''' </summary>
        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                ' Only the following character is checked: "(a)b" is reported and "(a) b" passes.
                Return ")"c
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides Function Create(r As WordRangeWrapper) As FixableTextWarningBase
            ' The warning only needs the after-space rule of its base class.
            Return New StandardSpaceAfterWarning(Me, r)
        End Function

        ''' <inheritdoc />
        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.RightParenthesis
        End Function

        ''' <inheritdoc />
        Friend Overrides Function GetDescription() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.RightParenthesis
        End Function
    End Class
End Namespace
