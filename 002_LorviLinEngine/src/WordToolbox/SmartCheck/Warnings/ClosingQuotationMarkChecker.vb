' Supplies the closing quotation mark and its warning text to the two-part punctuation check,
' choosing both from Options.Lang. French uses » and English uses the right double quotation mark
' U+201D. For any other language, both Description and PunctuationSign throw
' InvalidEnumArgumentException.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="TwoPartCharPunctuationChecker"/>
    ''' <summary>
    ''' Check for missing Closing Quotation Marks.
    ''' </summary>
    Public Class ClosingQuotationMarkChecker
        Inherits TwoPartCharPunctuationChecker

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.ClosingQuotationMark
        End Function

        ''' <summary>
        ''' Returns the shared Description, so callers with or without a checker instance read the
        ''' same message.
        ''' </summary>
        Friend Overrides Function GetDescription() As String
            Return Description
        End Function

        Public Shared ReadOnly Property Description As String
            Get
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        ' For French, the base message is followed by wording that the mark needs
                        ' a non-breaking space before it and a space after it.
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.ClosingQuotationMark & Common.Language.Messages.Instance.SmartCheck.WarningDescription.PrecededByNonBreakingSpaceAndFollowedBySpacePl
                    Case Common.Language.SupportedLanguages.English
                        ' For English, the mark must not be preceded by a space and must be
                        ' followed by one.
                        Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.ClosingQuotationMark & Common.Language.Messages.Instance.SmartCheck.WarningDescription.NotPrecededBySpaceAndFollowedBySpacePl
                    Case Else
                        Throw New ComponentModel.InvalidEnumArgumentException("Lang")
                End Select
            End Get
        End Property

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        Return "»"c
                    Case Common.Language.SupportedLanguages.English
                        Return ChrW(&H201D)
                    Case Else
                        Throw New ComponentModel.InvalidEnumArgumentException("Lang")
                End Select
            End Get
        End Property

    End Class
End Namespace
