' Defines how footnotes are written and read back: markers in body text take the form "(n)" raised
' by a baseline offset, while entries in the footnote shape carry the same "(n)" preceded by an
' invisible character. The regexes find these texts, the parse functions recover n from matched
' text, and the format functions build it from n.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions.FloatExtensions

Namespace PowerPoint.Footnotes
    Public Class SimpleFootnoteFormat

        ''' <summary>
        ''' Fraction of the font height that the marker is raised; ApplyFontFormatting writes it and
        ''' IsFontFormatting checks it, so both stay in step.
        ''' </summary>
        Private Const BaselineOffset As Double = 0.3

        Public ReadOnly Property FootnoteInSuperscriptRegex As Regex = New Regex("\(\d+\)")

        ''' <summary>
        ''' Character used to correct bracket issues in footnotes
        ''' </summary>
        Public Const InvisibleCharacter As Char = ChrW(&H200B)

        ''' <summary>
        ''' Requires the invisible character before the bracket, so it matches footnote shape
        ''' entries but not plain "(n)" markers; the superscript regex has no prefix and also
        ''' matches the bracketed part of shape entries.
        ''' </summary>
        Public ReadOnly Property FootnoteInFootnoteShapeRegex As Regex = New Regex(String.Format("{0}\(\d+\)", InvisibleCharacter))

        ''' <summary>
        ''' Apply footnote formatting on text range
        ''' </summary>
        ''' <param name="footnoteFlag">Flag must be selected</param>
        Public Sub ApplyFontFormatting(footnoteFlag As TextRange)
            footnoteFlag.Font.BaselineOffset = CSng(BaselineOffset)
        End Sub

        ''' <summary>
        ''' Given a text like '(12)' return the number 12
        ''' </summary>
        Public Function ParseIndexInSuperscript(text As String) As Integer
            ' Drops the closing and then the opening bracket, so "(12)" becomes "12" and then 12;
            ' any non-digit text left between the brackets makes Integer.Parse throw.
            Return Integer.Parse(text.Remove(text.Length - 1, 1).Remove(0, 1))
        End Function

        Public Function ParseIndexInFootnoteShape(text As String) As Integer
            ' Drops the closing bracket, then the invisible character and the opening bracket, so
            ' the invisible character followed by "(7)" gives "7".
            Return Integer.Parse(text.Remove(text.Length - 1, 1).Remove(0, 2))
        End Function

        Public Function FormatSuperScript(index As Integer) As String
            Return String.Format("({0})", index)
        End Function

        Public Function FormatShape(index As Integer) As String
            Return String.Format(
                "{0}({1})", InvisibleCharacter, index)
        End Function

        Public Function IsFontFormatting(textRange As TextRange) As Boolean
            ' Compares within a tolerance because the offset is stored as a Single and may not
            ' read back as exactly 0.3.
            Return textRange.Font.BaselineOffset.AlmostEquals(CSng(BaselineOffset), 0.00001F)
        End Function
    End Class
End Namespace
