Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker for missing spaces before/after semicolons
    ''' </summary>
    Public Class SemiColonChecker
        Inherits TwoPartCharPunctuationChecker

        ''' <inheritdoc />
        ''' <summary>
        ''' Punctuation sign expected before vs after
        ''' </summary>
        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                ' English example: "a;b" and "a ;b" are reported, "a; b" passes.
                Return ";"c
            End Get
        End Property

        ''' <inheritdoc />
        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.SemiColon
        End Function

        ''' <inheritdoc />
        Friend Overrides Function GetDescription() As String
            Return Description
        End Function

        ''' <summary>
        ''' Correction description in UI (static property for test purposes)
        ''' </summary>
        Public Shared ReadOnly Property Description As String
            Get
                ' The language part is read from Options.Lang on each access.
                Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.SemiColon & LanguageDependentPartDescription
            End Get
        End Property
    End Class
End Namespace
