Imports LorviLin.Common.Language

Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="StandardSpaceBeforeChecker"/>
    ''' <summary>
    ''' Check for standard space before left parentheses.
    ''' </summary>
    Friend Class LeftParenthesisChecker
        Inherits StandardSpaceBeforeChecker

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Return "("c
            End Get
        End Property

        Friend Overrides Function GetName() As String
            Return Messages.Instance.SmartCheck.WarningName.LeftParenthesis
        End Function

        Friend Overrides Function GetDescription() As String
            Return Messages.Instance.SmartCheck.WarningDescription.LeftParenthesis
        End Function

        ''' <summary>
        ''' Uses StandardSpaceBeforeWarning instead of the base warning type. The rule checked is a
        ''' standard space before "(", as in "note (1)".
        ''' </summary>
        Protected Overrides Function Create(r As WordRangeWrapper) As FixableTextWarningBase
            Return New StandardSpaceBeforeWarning(Me, r)
        End Function
    End Class
End Namespace
