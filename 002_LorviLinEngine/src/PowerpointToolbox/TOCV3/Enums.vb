' Turns section and subsection numbers into the display strings shown in a table of contents,
' following the one numbering scheme held in NumType. UpdateSectionNumberString fills a top-level
' section's string. UpdateSubSectionNumberString fills a subsection's string and, for several
' schemes, puts the parent's string in front of it, so a parent must be updated before its
' children. Subsections below the first level ignore the scheme. The class is stored as XML with
' the presentation's TOC options, and an empty exception type sits next to it.
Option Explicit On
Option Strict On
Imports System.Reflection
Imports LorviLin.Common.Attributes

Namespace PowerpointToolbox.TOCV3

    <System.Serializable(), SerializedIn("TocContentOptions", Method.XmlSerializer, "Stored in the Presentation Tags"), ComponentModel.TypeConverter(GetType(ComponentModel.ExpandableObjectConverter))>
    Public Class NumberingOptions

        Friend Sub New(num As NumberingTypes)
            NumType = num
        End Sub

        ''' <summary>
        ''' The parameterless constructor leaves NumType at its default value, FullArabic (0).
        ''' </summary>
        Private Sub New()
        End Sub

        <Obfuscation(Exclude:=True, Feature:="default")>
        Public Enum NumberingTypes
            FullArabic = 0
            ArabicAndLetters = 1
            RomanAndLetters = 2
            ArabicAndCapitalLetters = 3
            RomanAndArabic = 4
            RomanAndArabic2 = 5
            LettersAndArabic = 6
            RomanAndLettersLight = 7
            RomanAndSmallLettersLight = 8
            FullChinese = 9
            ArabicAndSmallRoman = 10
        End Enum

        <ComponentModel.Description(
            "FullArabic : 1 1.1 ... ArabicAndLetters : I I.a I.b I.c ... ArabicAndCapitalLetters : 1 1.A 1.B 1.C ... RomanAndArabic : I 1.1 ... RomanAndArabic2 : I I.1 ... LettersAndArabic : A A.1 ... RomanAndLettersLight: I A B C ... RomanAndSmallLettersLight: I a b c ... FullChinese: 一 一.一 一.二 一.三 ...  ArabicAndSmallRoman: 1 i ii")>
        Public Property NumType As NumberingTypes

        ''' <summary>
        ''' The string is cleared first, so an unnumbered section always ends with an empty string.
        ''' A scheme not listed in the Select also leaves it empty.
        ''' </summary>
        Friend Sub UpdateSectionNumberString(section As Section)
            section.SectionNumberString = ""
            If section.IsNumbered Then
                Dim tmp As Integer
                Select Case NumType
                    Case NumberingTypes.FullArabic, NumberingTypes.ArabicAndLetters, NumberingTypes.ArabicAndCapitalLetters, NumberingTypes.ArabicAndSmallRoman
                        section.SectionNumberString = section.SectionNumber.ToString
                    Case NumberingTypes.RomanAndLetters, NumberingTypes.RomanAndArabic, NumberingTypes.RomanAndArabic2, NumberingTypes.RomanAndLettersLight, NumberingTypes.RomanAndSmallLettersLight
                        section.SectionNumberString = Tools.Translation.Translator.IntToRoman(section.SectionNumber)
                    Case NumberingTypes.LettersAndArabic
                        tmp = section.SectionNumber
                        section.SectionNumberString = ""
                        ' This is bijective base 26: each pass takes the last letter from (tmp -
                        ' 1) Mod 26 and then removes that place. The division leaves k + 1/26,
                        ' which CInt rounds down to k. For 28, ordinal 1 gives B and tmp becomes
                        ' 1; ordinal 0 then gives A, so the result is AB. For 26 the result is Z
                        ' alone, and for 27 it is AA.
                        While tmp > 0
                            Dim letterOrdinal As Integer = (tmp - 1) Mod 26
                            section.SectionNumberString = Tools.Translation.Translator.Alphabet(letterOrdinal).ToUpper() + section.SectionNumberString
                            tmp = CInt((tmp - letterOrdinal) / 26)
                        End While
                    Case NumberingTypes.FullChinese
                        section.SectionNumberString = Tools.Translation.Translator.IntToChinese(section.SectionNumber)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' A subsection with no parent keeps an empty string. Levels above 1 go to
        ''' GetThirdLevelSectionNumber whatever NumType is. Otherwise the scheme chooses the
        ''' subsection's own part and whether the parent's string is put in front of it.
        ''' </summary>
        Friend Sub UpdateSubSectionNumberString(section As SubSection)
            section.SectionNumberString = ""
            If section.ParentSection Is Nothing Then
                'Keep an empty section number string
            ElseIf section.SubSectionLevel > 1 Then
                section.SectionNumberString = GetThirdLevelSectionNumber(section)
            Else
                Select Case NumType
                    ' This scheme adds no parent prefix, so subsection 2 becomes ii on its own.
                    Case NumberingTypes.ArabicAndSmallRoman
                        section.SectionNumberString = Tools.Translation.Translator.IntToRoman(section.SectionNumber).ToLower
                    ' With RomanAndArabic2, subsection 2 under a parent whose string is II becomes
                    ' II.2.
                    Case NumberingTypes.FullArabic, NumberingTypes.RomanAndArabic2, NumberingTypes.LettersAndArabic
                        section.SectionNumberString = section.SectionNumber.ToString
                        AppendParentSectionNumString(section)
                    Case NumberingTypes.ArabicAndLetters, NumberingTypes.RomanAndLetters
                        section.SectionNumberString = Tools.Translation.Translator.IntToLetter(section.SectionNumber)
                        AppendParentSectionNumString(section)
                    Case NumberingTypes.ArabicAndCapitalLetters
                        section.SectionNumberString = Tools.Translation.Translator.IntToLetter(section.SectionNumber).ToUpper
                        AppendParentSectionNumString(section)
                    ' The prefix here is the parent's integer, not its Roman string, so subsection
                    ' 2 under section III becomes 3.2.
                    Case NumberingTypes.RomanAndArabic
                        section.SectionNumberString = section.SectionNumber.ToString
                        AppendParentSectionNum(section)
                    ' The two Light schemes show only the subsection's own letter and never add
                    ' the parent's number.
                    Case NumberingTypes.RomanAndLettersLight
                        section.SectionNumberString = Tools.Translation.Translator.IntToLetter(section.SectionNumber).ToUpper
                    Case NumberingTypes.RomanAndSmallLettersLight
                        section.SectionNumberString = Tools.Translation.Translator.IntToLetter(section.SectionNumber)
                    Case NumberingTypes.FullChinese
                        section.SectionNumberString = Tools.Translation.Translator.IntToChinese(section.SectionNumber)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string for the one client code listed, so deeper levels show no number
        ''' for that client. Every other client gets the bare integer with no parent prefix.
        ''' </summary>
        Private Shared Function GetThirdLevelSectionNumber(section As SubSection) As String
            Select Case Config.ClientSettings.ClientSettingsHelper.GetClientCode
                Case "Art02657"
                    Return ""
                Case Else
                    Return section.SectionNumber.ToString
            End Select
        End Function

        ''' <summary>
        ''' The prefix is added only when the parent's string is non-empty, so a subsection under an
        ''' unnumbered parent keeps only its own part. The parent's string must already be up to
        ''' date when this runs.
        ''' </summary>
        Private Sub AppendParentSectionNumString(subSection As SubSection)
            If subSection.ParentSection IsNot Nothing AndAlso Not String.IsNullOrEmpty(subSection.ParentSection.SectionNumberString) Then
                subSection.SectionNumberString = subSection.ParentSection.SectionNumberString & "." & subSection.SectionNumberString
            End If
        End Sub

        ''' <summary>
        ''' This uses the same non-empty guard on the parent's string, but the prefix is the
        ''' parent's integer SectionNumber, which the &amp; operator turns into text.
        ''' </summary>
        Private Sub AppendParentSectionNum(subSection As SubSection)
            If subSection.ParentSection IsNot Nothing AndAlso Not String.IsNullOrEmpty(subSection.ParentSection.SectionNumberString) Then
                subSection.SectionNumberString = subSection.ParentSection.SectionNumber & "." & subSection.SectionNumberString
            End If
        End Sub

    End Class

    ''' <summary>
    ''' The exception carries no message or data of its own.
    ''' </summary>
    <Serializable, SerializedIn("Not serialized", Method.NotSerialized, "")> Public Class TocAlgorithmTemplateException : Inherits Exception
        Public Sub New()
            MyBase.new()
        End Sub
    End Class
End Namespace
