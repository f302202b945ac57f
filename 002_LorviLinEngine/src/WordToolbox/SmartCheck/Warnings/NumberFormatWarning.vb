' Rewrites a flagged number in the grouping and decimal style of French or English. The
' constructor picks the separators first: French uses a comma for decimals and non-breaking spaces
' between groups, English a full stop and commas. It then computes the corrected text and
' refreshes the contexts.
Imports System.ComponentModel
Imports System.Globalization
Imports LorviLin.Common.Language
Imports LorviLin.Common.CharacterManipulation
Imports LorviLin.Engine.Tools

Namespace WordToolbox.SmartCheck.Warnings
Partial Friend Class NumberFormatWarning
    Inherits FixableTextWarningBase

    ''' <summary>
    ''' Built once per warning. Any other language throws InvalidEnumArgumentException before
    ''' ComputeCorrectText runs.
    ''' </summary>
    Private ReadOnly _numberFormat As NumberFormatInfo

    Public Sub New(ByVal check As IChecker, ByVal rng As WordRangeWrapper, ByVal lang As SupportedLanguages)
        MyBase.New(check, rng)

        Select Case lang
            Case SupportedLanguages.French
                _numberFormat = New NumberFormatInfo() With {
                    .NumberDecimalSeparator = ConstCharacters.COMMA,
                    .NumberGroupSeparator = ConstCharacters.NonBreakingSpace
                }
            Case SupportedLanguages.English
                _numberFormat = New NumberFormatInfo() With {
                    .NumberDecimalSeparator = ConstCharacters.FullStop,
                    .NumberGroupSeparator = ConstCharacters.COMMA
                }
            Case Else
                Throw New InvalidEnumArgumentException(NameOf(lang))
        End Select

        ComputeCorrectText()
        UpdateContext()
        UpdateCorrectTextContext()
    End Sub

    Friend Overrides ReadOnly Property Name() As String
        Get
            Return Messages.Instance.SmartCheck.WarningName.NumberFormat
        End Get
    End Property

    Protected Overrides Function ComputeCorrectText() As CheckResult
        Dim result As CheckResult = Checker.isError(RangeWrapper)

        If result = CheckResult.NoError Then
            Me.CorrectText = RangeWrapper.Text
        ElseIf result = CheckResult.ErrorDetected Then
            'rewriting number

            Dim number As String = RangeWrapper.Text

            'dissociate integer and decimal part
            Dim integerPart As String
            Dim decimalPart As String = ""
            Dim wrongDecimalSeparatorIndex As Integer = -1
            ' For a decimal number the helper returns the separator's index through the ByRef
            ' argument. The part after that index keeps its digits, with regular and non-breaking
            ' spaces removed.
            If CommonTools.IsDecimalNumber(RangeWrapper.Text, wrongDecimalSeparatorIndex) Then
                integerPart = number.Substring(0, wrongDecimalSeparatorIndex)
                decimalPart = number.Substring(wrongDecimalSeparatorIndex + 1)
                decimalPart = decimalPart.Replace(" ", "")
                decimalPart = decimalPart.Replace(ConstCharacters.NonBreakingSpace, "")
            Else
                integerPart = number
            End If

            ' Every comma, full stop and space is stripped from the integer part, whichever
            ' separators the text used, so only digits should reach Long.Parse.
            integerPart = integerPart.Replace(ConstCharacters.COMMA, "")
            integerPart = integerPart.Replace(ConstCharacters.FullStop, "")
            integerPart = integerPart.Replace(" ", "")
            integerPart = integerPart.Replace(ConstCharacters.NonBreakingSpace, "")

            Dim integerPartCorrectlyPresented As String
            Try
                ' The N0 format regroups by thousands with the chosen separator. Example: English
                ' "1 234 567" is reduced to "1234567" and becomes "1,234,567"; French gives the
                ' same groups joined by non-breaking spaces.
                integerPartCorrectlyPresented = Long.Parse(integerPart).ToString("N0", _numberFormat)
            Catch ex As FormatException
                ' An integer part that still fails to parse, such as an empty one, returns
                ' UnexpectedBehaviour and leaves CorrectText unchanged.
                Return CheckResult.UnexpectedBehaviour
            End Try

            If decimalPart = "" Then
                CorrectText = integerPartCorrectlyPresented
            Else
                ' The decimal part is rejoined with the language's separator. Example: English "3"
                ' and "14" give "3.14".
                CorrectText = integerPartCorrectlyPresented & _numberFormat.NumberDecimalSeparator & decimalPart
            End If
        End If
        Return result
    End Function
End Class
End Namespace
