Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker for missing spaces before/after question marks
    ''' </summary>
    Public Class QuestionMarkChecker
        Inherits TwoPartCharPunctuationChecker

        ''' <inheritdoc />
        Friend Overrides Function GetName() As String
            ' The name does not depend on the language, unlike the description below.
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.QuestionMark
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
                ' Options.Lang is read on each access, so the text follows language changes. An
                ' unsupported language throws InvalidEnumArgumentException.
                Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.QuestionMark & LanguageDependentPartDescription
            End Get
        End Property

        ''' <inheritdoc />
        ''' <summary>
        ''' Punctuation sign expected before vs after
        ''' </summary>
        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                ' French needs a non-breaking space before and a space after, as in "oui ? ".
                ' English needs no space before, as in "yes? ".
                Return "?"c
            End Get
        End Property
    End Class
End Namespace
