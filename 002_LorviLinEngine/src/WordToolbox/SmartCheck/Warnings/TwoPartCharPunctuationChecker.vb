' Sets the spacing rules for two-part punctuation from Options.Lang, which is read on every
' access. French expects a non-breaking space before the sign and a space after it. English
' expects no space before and a space after. Because both expected characters always have a value,
' the expected length is 3, which matches the one-character enlargement on each side done by the
' parent.
Imports System.ComponentModel
Imports LorviLin.Common.Language

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Checker base class for punctuation signs which consist of two characters (in practice: a missing space before or after)
    ''' </summary>
    Public MustInherit Class TwoPartCharPunctuationChecker
        Inherits PunctuationCheckerCharBeforeAndAfter
        ''' <summary>
        ''' Subclasses append this to their own description text, so the message follows the active
        ''' language.
        ''' </summary>
        Protected Shared ReadOnly Property LanguageDependentPartDescription As String
            Get
                Select Case Options.Lang
                    Case SupportedLanguages.French
                        Return Messages.Instance.SmartCheck.WarningDescription.PrecededByNonBreakingSpaceAndFollowedBySpace
                    Case SupportedLanguages.English
                        Return Messages.Instance.SmartCheck.WarningDescription.NotPrecededBySpaceAndFollowedBySpace
                    Case Else
                        Throw New InvalidEnumArgumentException(NameOf(Options.Lang))
                End Select
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides ReadOnly Property ExpectedPrecedingCharacter As PossibleSurroundingCharacter?
            Get
                Select Case Options.Lang
                    Case SupportedLanguages.French
                        ' In French a standard space before the sign fails, because the
                        ' NonBreakingSpace rule accepts only a non-breaking space.
                        Return PossibleSurroundingCharacter.NonBreakingSpace
                    Case SupportedLanguages.English
                        ' NotASpace accepts any character except a standard or non-breaking space.
                        Return PossibleSurroundingCharacter.NotASpace
                    Case Else
                        Throw New InvalidEnumArgumentException(NameOf(Options.Lang))
                End Select
            End Get
        End Property

        ''' <inheritdoc />
        Protected Overrides ReadOnly Property ExpectedFollowingCharacter As PossibleSurroundingCharacter?
            Get
                ' StandardSpace accepts either a standard or a non-breaking space after the sign.
                Return PossibleSurroundingCharacter.StandardSpace
            End Get
        End Property
    End Class
End Namespace
