' An inconsistency warning for quotation marks. Fix rewrites the single quote in the range into
' the style of the chosen match, keeping whether it opens or closes. The constructor only passes
' its arguments to InconsistencyWarning and never calls ComputeCorrectText, which throws if
' reached, so the text changes only through Fix.
Imports System.ComponentModel
Imports LorviLin.Common.CharacterManipulation

Namespace WordToolbox.SmartCheck.Warnings

Friend Class InconsistentQuotesWarning
    Inherits InconsistencyWarning

    Public Sub New(check As IChecker, rng As WordRangeWrapper, fixParameter As Object)
        MyBase.New(check, rng, fixParameter)
    End Sub

    Friend Overrides ReadOnly Property Name As String
        Get
            Return Common.Language.Messages.Instance.SmartCheck.WarningName.InconsistentQuotes
        End Get
    End Property

    ''' <summary>
    ''' Both the match and the range text must trim to exactly one character, otherwise Single
    ''' throws InvalidOperationException. On success the status becomes NoError.
    ''' </summary>
    Friend Overrides Sub Fix(match As Object)
        Dim replacementChar As Char = CStr(match).Trim.ToCharArray.Single
        Dim replacedChar As Char = RangeWrapper.Text.Trim.ToCharArray.Single

        RangeWrapper.Text = GetFixedText(replacementChar, replacedChar)
        _Status = CheckResult.NoError
    End Sub

    ''' <summary>
    ''' The match picks the style family (curly double quotes, guillemets or curly single quotes),
    ''' and the replaced character picks opening or closing. Example: a match of "»" with an opening
    ''' quote in the range gives "«" followed by a non-breaking space. A replaced character that is
    ''' neither opening nor closing throws NotSupportedException.
    ''' </summary>
    Private Shared Function GetFixedText(replacementChar As Char, replacedChar As Char) As String
        Select Case replacementChar
            Case ChrW(&H201C), ChrW(&H201D)
                If ConstCharacters.IsAnExtendedOpeningQuotationMark(replacedChar) Then
                    Return ChrW(&H201C)
                ElseIf ConstCharacters.IsAnExtendedClosingQuotationMark(replacedChar) Then
                    Return ChrW(&H201D)
                Else
                    Throw New NotSupportedException
                End If

            Case "«"c, "»"c
                If ConstCharacters.IsAnExtendedOpeningQuotationMark(replacedChar) Then
                    Return $"«{ConstCharacters.NonBreakingSpace}"
                ElseIf ConstCharacters.IsAnExtendedClosingQuotationMark(replacedChar) Then
                    Return $"{ConstCharacters.NonBreakingSpace}»"
                Else
                    Throw New NotSupportedException
                End If
            Case ChrW(&H2018), ChrW(&H2019)
                If ConstCharacters.IsAnExtendedOpeningQuotationMark(replacedChar) Then
                    Return ChrW(&H2018)
                ElseIf ConstCharacters.IsAnExtendedClosingQuotationMark(replacedChar) Then
                    Return ChrW(&H2019)
                Else
                    Throw New NotSupportedException
                End If
            Case Else
                Throw New InvalidEnumArgumentException(NameOf(replacementChar))
        End Select
    End Function

    Protected Overrides Function ComputeCorrectText() As CheckResult
        Throw New InvalidOperationException
    End Function

End Class
End Namespace
