' Builds the INumberingType for a chosen numbering option. Each one pairs a tooltip, the option
' value and two number translators, and may be wrapped in a decorator that decides whether the
' section number appears inside subsection labels. Create serves regular sections and
' CreateForAppendix serves appendix sections. For each option both methods choose the same
' translators and wrappers; they differ only in tooltip text, which CreateForAppendix takes from
' the appendix group. The six translator services are injected once and handed to every instance
' the factory returns.
Imports System.ComponentModel
Imports LorviLin.Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Translation

Namespace PowerPoint.TOCV3.Options.NumberingTypes
    Public Class NumberingTypeFactory

        ''' <summary>
        ''' Each translator fills one of the two translator slots of NumberingType. The same
        ''' instance can fill both slots, as for FullArabic and FullChinese.
        ''' </summary>
        Private ReadOnly _numberToLowerCaseLetterTranslatorService As NumberToLowerCaseLetterTranslatorService
        Private ReadOnly _numberToRomanTranslatorService As NumberToRomanTranslatorService
        Private ReadOnly _numberToSmallRomanTranslatorService As NumberToSmallRomanTranslatorService
        Private ReadOnly _numberToStringNumberTranslatorService As NumberToStringNumberTranslatorService
        Private ReadOnly _numberToUpperCaseLetterTranslatorService As NumberToUpperCaseLetterTranslatorService
        Private ReadOnly _numberToChineseTranslatorService As NumberToChineseTranslatorService

        ''' <summary>
        ''' The parameter order differs from the field order because small Roman comes last.
        ''' Positional callers must follow this signature, not the field list.
        ''' </summary>
        Public Sub New(ByVal numberToLowerCaseLetterTranslatorService As NumberToLowerCaseLetterTranslatorService, ByVal numberToRomanTranslatorService As NumberToRomanTranslatorService, ByVal numberToStringNumberTranslatorService As NumberToStringNumberTranslatorService, ByVal numberToUpperCaseLetterTranslatorService As NumberToUpperCaseLetterTranslatorService, ByVal numberToChineseTranslatorService As NumberToChineseTranslatorService, ByVal numberToSmallRomanTranslatorService As NumberToSmallRomanTranslatorService)
            _numberToLowerCaseLetterTranslatorService = numberToLowerCaseLetterTranslatorService
            _numberToRomanTranslatorService = numberToRomanTranslatorService
            _numberToStringNumberTranslatorService = numberToStringNumberTranslatorService
            _numberToUpperCaseLetterTranslatorService = numberToUpperCaseLetterTranslatorService
            _numberToChineseTranslatorService = numberToChineseTranslatorService
            _numberToSmallRomanTranslatorService = numberToSmallRomanTranslatorService
        End Sub

        ''' <summary>
        ''' Passes the tooltip, the option value and two translators to NumberingType. The
        ''' translators are given in the order in which the option's name lists the numbering
        ''' styles.
        ''' </summary>
        Public Function Create(ByVal type As NumberingOptions.NumberingTypes) As INumberingType
            Select Case type
                ' Options that are not Light are wrapped in WithSectionInSubsectionLabel, so their
                ' subsection labels always contain the section label followed by ".". This case
                ' passes the enum constant instead of type, which holds the same value here.
                Case NumberingOptions.NumberingTypes.RomanAndLetters
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.RomanAndSmallLetters, NumberingOptions.NumberingTypes.RomanAndLetters, _numberToRomanTranslatorService, _numberToLowerCaseLetterTranslatorService))
                ' Light variants, FullChinese and ArabicAndSmallRoman return the bare
                ' NumberingType. Whether their section number appears in subsection labels is
                ' therefore left to NumberingType itself.
                Case NumberingOptions.NumberingTypes.RomanAndSmallLettersLight
                    Return New NumberingType(NumberingTypesTooltips.RomanAndSmallLettersLight, type, _numberToRomanTranslatorService, _numberToLowerCaseLetterTranslatorService)
                Case NumberingOptions.NumberingTypes.FullArabic
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.FullArabic, type, _numberToStringNumberTranslatorService, _numberToStringNumberTranslatorService))
                ' Uses the same translators as RomanAndArabic2, but the extra string-number
                ' translator replaces the Roman section number inside subsection labels.
                ' RomanAndArabic2 keeps the Roman section there. In both options the standalone
                ' section label is Roman.
                Case NumberingOptions.NumberingTypes.RomanAndArabic
                    Return New WithSectionInSubsectionLabelDifferentFromSectionLabelAlone(New NumberingType(NumberingTypesTooltips.RomanAndArabic, type, _numberToRomanTranslatorService, _numberToStringNumberTranslatorService), _numberToStringNumberTranslatorService)
                Case NumberingOptions.NumberingTypes.ArabicAndLetters
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.ArabicAndLetters, type, _numberToStringNumberTranslatorService, _numberToLowerCaseLetterTranslatorService))
                Case NumberingOptions.NumberingTypes.ArabicAndCapitalLetters
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.ArabicAndCapitalLetters, type, _numberToStringNumberTranslatorService, _numberToUpperCaseLetterTranslatorService))
                Case NumberingOptions.NumberingTypes.RomanAndArabic2
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.RomanAndArabic2, type, _numberToRomanTranslatorService, _numberToStringNumberTranslatorService))
                Case NumberingOptions.NumberingTypes.LettersAndArabic
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.LettersAndArabic, type, _numberToUpperCaseLetterTranslatorService, _numberToStringNumberTranslatorService))
                Case NumberingOptions.NumberingTypes.RomanAndLettersLight
                    Return New NumberingType(NumberingTypesTooltips.RomanAndCapitalLettersLight, type, _numberToRomanTranslatorService, _numberToUpperCaseLetterTranslatorService)
                Case NumberingOptions.NumberingTypes.FullChinese
                    ' A single translator instance serves both the section and the subsection
                    ' level.
                    Return New NumberingType(NumberingTypesTooltips.FullChineseLight, type, _numberToChineseTranslatorService, _numberToChineseTranslatorService)
                Case NumberingOptions.NumberingTypes.ArabicAndSmallRoman
                    Return New NumberingType(NumberingTypesTooltips.ArabicAndSmallRomanLight, type, _numberToStringNumberTranslatorService, _numberToSmallRomanTranslatorService)
                ' Reached for enum values that have no case, including integers cast to the enum
                ' that lie outside its members. The exception records the parameter name, the
                ' value and the enum type.
                Case Else
                    Throw New InvalidEnumArgumentException(NameOf(type), type, GetType(NumberingOptions.NumberingTypes))
            End Select
        End Function

        ''' <summary>
        ''' Must stay in step with Create: each case keeps the same translators and wrapper and
        ''' changes only the tooltip, which comes from the AppendixSubsections group.
        ''' </summary>
        Public Function CreateForAppendix(ByVal type As NumberingOptions.NumberingTypes) As INumberingType
            Select Case type
                Case NumberingOptions.NumberingTypes.RomanAndLetters
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.AppendixSubsections.SmallLetters, type, _numberToRomanTranslatorService, _numberToLowerCaseLetterTranslatorService))
                Case NumberingOptions.NumberingTypes.RomanAndSmallLettersLight
                    Return New NumberingType(NumberingTypesTooltips.AppendixSubsections.SmallLettersLight, type, _numberToRomanTranslatorService, _numberToLowerCaseLetterTranslatorService)
                Case NumberingOptions.NumberingTypes.FullArabic
                    ' FullArabic, RomanAndArabic, RomanAndArabic2 and LettersAndArabic all use the
                    ' same Arabic appendix tooltip, even though their section numbering differs.
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.AppendixSubsections.Arabic, type, _numberToStringNumberTranslatorService, _numberToStringNumberTranslatorService))
                Case NumberingOptions.NumberingTypes.RomanAndArabic
                    Return New WithSectionInSubsectionLabelDifferentFromSectionLabelAlone(New NumberingType(NumberingTypesTooltips.AppendixSubsections.Arabic, type, _numberToRomanTranslatorService, _numberToStringNumberTranslatorService), _numberToStringNumberTranslatorService)
                Case NumberingOptions.NumberingTypes.ArabicAndLetters
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.AppendixSubsections.SmallLetters, type, _numberToStringNumberTranslatorService, _numberToLowerCaseLetterTranslatorService))
                Case NumberingOptions.NumberingTypes.ArabicAndCapitalLetters
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.AppendixSubsections.CapitalLetters, type, _numberToStringNumberTranslatorService, _numberToUpperCaseLetterTranslatorService))
                Case NumberingOptions.NumberingTypes.RomanAndArabic2
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.AppendixSubsections.Arabic, type, _numberToRomanTranslatorService, _numberToStringNumberTranslatorService))
                Case NumberingOptions.NumberingTypes.LettersAndArabic
                    Return New WithSectionInSubsectionLabel(New NumberingType(NumberingTypesTooltips.AppendixSubsections.Arabic, type, _numberToUpperCaseLetterTranslatorService, _numberToStringNumberTranslatorService))
                Case NumberingOptions.NumberingTypes.RomanAndLettersLight
                    Return New NumberingType(NumberingTypesTooltips.AppendixSubsections.CapitalLettersLight, type, _numberToRomanTranslatorService, _numberToUpperCaseLetterTranslatorService)
                Case NumberingOptions.NumberingTypes.FullChinese
                    Return New NumberingType(NumberingTypesTooltips.AppendixSubsections.AppendixChineseLight, type, _numberToChineseTranslatorService, _numberToChineseTranslatorService)
                Case NumberingOptions.NumberingTypes.ArabicAndSmallRoman
                    Return New NumberingType(NumberingTypesTooltips.AppendixSubsections.SmallRomanLight, type, _numberToStringNumberTranslatorService, _numberToSmallRomanTranslatorService)
                ' Fails in the same way as Create for unhandled values.
                Case Else
                    Throw New InvalidEnumArgumentException(NameOf(type), type, GetType(NumberingOptions.NumberingTypes))
            End Select
        End Function

    End Class
End Namespace
