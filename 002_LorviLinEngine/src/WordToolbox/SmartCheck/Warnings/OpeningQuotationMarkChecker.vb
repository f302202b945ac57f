' Supplies the opening quotation mark and its surrounding rules to the before-and-after
' punctuation check, chosen from Options.Lang. In every language the mark must follow a standard
' space. After the mark, French expects a non-breaking space and English expects no space. For any
' other language, the description, the sign and the following rule throw
' InvalidEnumArgumentException, but the preceding rule does not.
Namespace WordToolbox.SmartCheck.Warnings
    ''' <inheritdoc cref="PunctuationCheckerCharBeforeAndAfter"/>
    ''' <summary>
    ''' Check for unexpected characters before and after opening quotation marks.
    ''' </summary>
    Friend Class OpeningQuotationMarkChecker
        Inherits PunctuationCheckerCharBeforeAndAfter

        Friend Overrides Function GetName() As String
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.OpeningQuotationMark
        End Function

        Friend Overrides Function GetDescription() As String
            Select Case Options.Lang
                Case Common.Language.SupportedLanguages.French
                    Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.OpeningQuotationMark & Common.Language.Messages.Instance.SmartCheck.WarningDescription.FollowedByNonBreakingSpacePl
                Case Common.Language.SupportedLanguages.English
                    Return Common.Language.Messages.Instance.SmartCheck.WarningDescription.OpeningQuotationMark & Common.Language.Messages.Instance.SmartCheck.WarningDescription.NotFollowedBySpacePl
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException("Lang")
            End Select
        End Function

        Protected Overrides ReadOnly Property PunctuationSign As Char
            Get
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        Return "«"c
                    Case Common.Language.SupportedLanguages.English
                        ' English uses the left double quotation mark U+201C, the counterpart of
                        ' the U+201D used by the closing-mark check.
                        Return ChrW(&H201C)
                    Case Else
                        Throw New ComponentModel.InvalidEnumArgumentException("Lang")
                End Select
            End Get
        End Property

        Protected Overrides ReadOnly Property ExpectedPrecedingCharacter As PossibleSurroundingCharacter?
            Get
                ' Returned for every language without a Select Case, so this rule never throws.
                Return PossibleSurroundingCharacter.StandardSpace
            End Get
        End Property

        Protected Overrides ReadOnly Property ExpectedFollowingCharacter As PossibleSurroundingCharacter?
            Get
                Select Case Options.Lang
                    Case Common.Language.SupportedLanguages.French
                        ' For example, « bonjour » needs a non-breaking space right after «, while
                        ' in English “hello” the word must start immediately after the mark.
                        Return PossibleSurroundingCharacter.NonBreakingSpace
                    Case Common.Language.SupportedLanguages.English
                        Return PossibleSurroundingCharacter.NotASpace
                    Case Else
                        Throw New ComponentModel.InvalidEnumArgumentException("Lang")
                End Select
            End Get
        End Property

    End Class
End Namespace
