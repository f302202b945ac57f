' Declares the colon as the sign for the two-part punctuation check and builds its warning text
' from Options.Lang. The sign is the same in every language; only the description changes. A
' language other than French or English makes Description throw.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TwoPartCharPunctuationChecker"/>
    ''' <summary>
    ''' Check for unexpected characters before and after a colon.
    ''' </summary>
    Public Class ColonChecker
        Inherits TwoPartCharPunctuationChecker


        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Return ":"c
            End Get
        End Property

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.Colon
        End Function

        ''' <summary>
        ''' Delegates to the shared Description, so instance and static callers show identical text.
        ''' </summary>
        Friend Overrides Function GetDescription() As String
            Return Description
        End Function

        Public Shared ReadOnly Property Description As String
            Get
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        ' French wants a non-breaking space before the colon and a space after it;
                        ' English wants no space before it and a space after it.
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.Colon & Common.Language.Messages.Instance.SmartCheck.WarningDescription.PrecededByNonBreakingSpaceAndFollowedBySpacePl
                    Case Common.Language.SupportedLanguages.English
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.Colon & Common.Language.Messages.Instance.SmartCheck.WarningDescription.NotPrecededBySpaceAndFollowedBySpacePl
                    Case Else
                        Throw New ComponentModel.InvalidEnumArgumentException("Lang")
                End Select
            End Get
        End Property
    End Class
End Namespace
