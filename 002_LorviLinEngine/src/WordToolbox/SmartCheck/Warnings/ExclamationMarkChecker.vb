' Declares the exclamation mark as the sign for the two-part punctuation check, and the sign is
' the same in every language. The description joins the exclamation-mark message with the
' inherited LanguageDependentPartDescription. That makes the surrounding-space wording follow the
' inherited language logic rather than a local Select Case.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TwoPartCharPunctuationChecker"/>
    ''' <summary>
    ''' Check for missing exclamation marks.
    ''' </summary>
    Public Class ExclamationMarkChecker
        Inherits TwoPartCharPunctuationChecker

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.ExclamationMark
        End Function

        Friend Overrides Function GetDescription() As String
            Return Description
        End Function

        Public Shared ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.ExclamationMark & LanguageDependentPartDescription
            End Get
        End Property

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Return "!"c
            End Get
        End Property
    End Class
End Namespace
