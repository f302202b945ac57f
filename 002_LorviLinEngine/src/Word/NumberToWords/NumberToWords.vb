' Writes a number selected in a Word document out in words, with currency units, and inserts that
' text in parentheses right after the number's last digit. The constructor picks an ILanguage and
' an ICurrency once. Apply then checks and splits the selected text. GetResult builds the phrase
' through UpdateResult and writes it into a collapsed range. A number that fails the check or has
' more than 12 digits is reported in a message box, and the document is left unchanged.
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Word.NumberToWords.Currency
Imports LorviLin.Engine.Word.NumberToWords.Language

Namespace Word.NumberToWords
    Friend Class NumberToWords
        Private ReadOnly Property CurrentILang As ILanguage
        Private ReadOnly Property Currency As ICurrency

        ''' <summary>
        ''' Throws InvalidEnumArgumentException if either enum value has no matching case, so a
        ''' built instance always holds both a language and a currency.
        ''' </summary>
        Friend Sub New(currencyType As CurrencyType, languageChoice As LanguageChoice)
            _CurrentILang = GetLanguage(languageChoice)
            _Currency = GetCurrency(currencyType, languageChoice)
        End Sub

        ''' <summary>
        ''' Only Pound receives the language choice, which selects its English or French unit names.
        ''' </summary>
        Private Shared Function GetCurrency(currencyType As CurrencyType, languageChoice As LanguageChoice) As ICurrency
            Select Case currencyType
                Case CurrencyType.Euro
                    Return New Euro()
                Case CurrencyType.Dollar
                    Return New Dollar()
                Case CurrencyType.Pound
                    Return New Pound(languageChoice)
                Case Else
                    Throw New InvalidEnumArgumentException("currency")
            End Select
        End Function

        Private Shared Function GetLanguage(languageChoice As LanguageChoice) As ILanguage
            Select Case languageChoice
                Case LanguageChoice.French
                    Return New French()
                Case LanguageChoice.English
                    Return New English()
                Case Else
                    Throw New InvalidEnumArgumentException("languageChoice")
            End Select
        End Function

        Friend Sub Apply(rng As Range)
            If (rng.Text Is Nothing) Then Return
            Dim number =
                    rng.Text.TrimSpacesAndNewLines

            Dim integerPart As String

            If Not CommonTools.IsANumber(number) Then

                UserDialog.ShowMsgBox(Messages.Instance.Word.WrongSelection.NotAPositiveNumber,
                                      MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground,
                                      Messages.Instance.Common.TitleActionImpossible)
            Else

                Dim decimalPart = String.Empty

                ' Splits off the decimal digits. For "12.50", position starts at 3; that character
                ' is a digit, so position steps back to 2, giving "12" and "50". For "12.5", the
                ' separator is already at 2, giving "12" and "5".
                If CommonTools.IsDecimalNumberWithTwoDigits(number) Then
                    Dim position = number.Length - 2
                    If Char.IsNumber(number.Chars(position)) Then
                        position -= 1
                    End If
                    integerPart = number.Substring(0, position)
                    decimalPart = number.Substring(position + 1)
                Else
                    integerPart = number
                End If

                ' Strips commas, dots, spaces and non-breaking spaces, so "1 000" becomes "1000"
                ' before the 12-digit limit is checked.
                integerPart = integerPart.Replace(",", "").Replace(".", "").Replace(" ", "").Replace(ChrW(160), "")
                If integerPart.Length > 12 Then
                    UserDialog.ShowMsgBox(Messages.Instance.Word.WrongSelection.NumberTooBig, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)

                Else

                    Dim rngNumber = rng.Duplicate
                    ' Pulls the end back past any trailing non-digits, then collapses the range
                    ' there so the inserted text lands right after the last digit.
                    rngNumber.MoveEndUntil("0123456789", WdConstants.wdBackward)
                    rngNumber.Start = rngNumber.End
                    GetResult(integerPart, decimalPart, rngNumber)

                    rng.Select()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Appends the words for part and a space, adds the new result length to position, then
        ''' appends the unit and stores the unit's length in length.
        ''' </summary>
        Private Sub UpdateResult(ByRef result As String, part As String, ByRef position As Integer, ByRef length As Integer, currencyString As String)
            result &= CurrentILang.WriteInFull(part) & " "
            position += result.Length
            result &= currencyString
            length = currencyString.Length
        End Sub

        Private Sub GetResult(integerPart As String, decimalPart As String, rng As Range)
            Dim result = String.Empty
            Dim needsAnd = True
            Dim positionInteger = 0
            Dim positionDecimal = 0
            Dim defaultPositionInteger = 2
            Dim defaultPositionDecimal = defaultPositionInteger

            Select Case integerPart
                ' Zero main units are left out when a decimal part follows, and no conjunction is
                ' added. With no decimal part, zero is written further down with the plural unit.
                Case "0"
                    needsAnd = False
                    If decimalPart <> "" Then
                        defaultPositionInteger = 0
                    End If
                Case "1"
                    UpdateResult(result, integerPart, defaultPositionInteger, positionInteger, Currency.MainUnit)
                Case Else
                    Dim currencyMainUnitPlural = Currency.MainUnitPlural
                    ' For exact multiples of a million, the language's De text is put in front of
                    ' the plural unit.
                    If (needsCurrencyArticleInFrench(Long.Parse(integerPart))) Then
                        currencyMainUnitPlural = CurrentILang.De & currencyMainUnitPlural
                    End If
                    UpdateResult(result, integerPart, defaultPositionInteger, positionInteger, currencyMainUnitPlural)
            End Select

            If decimalPart <> "" Then
                ' A single decimal digit means tenths, so "5" is padded to "50" before it is
                ' written out.
                If decimalPart.Length = 1 Then
                    decimalPart &= "0"
                End If

                If needsAnd Then
                    result &= String.Format(" {0} ", CurrentILang.And)
                End If

                ' Only "01" takes the singular fractional unit; every other value, including "00",
                ' takes the plural.
                Select Case decimalPart
                    Case "01"
                        UpdateResult(result, decimalPart, defaultPositionDecimal, positionDecimal, Currency.FractionalUnit)
                    Case Else
                        UpdateResult(result, decimalPart, defaultPositionDecimal, positionDecimal, Currency.FractionalUnitPlural)
                End Select
            Else
                If needsAnd = False Then
                    UpdateResult(result, integerPart, defaultPositionInteger, positionInteger, Currency.MainUnitPlural)
                End If
            End If

            ' Wraps the phrase in parentheses with a leading space and inserts it at the collapsed
            ' point.
            rng.Text = String.Format(" ({0})", result)
        End Sub

        ''' <summary>
        ''' True for nonzero multiples of 1,000,000: 2000000 gives true, while 2500000 and 0 give
        ''' false.
        ''' </summary>
        Private Function needsCurrencyArticleInFrench(integerPart As Long) As Boolean
            Return integerPart <> 0 AndAlso integerPart Mod 1000000.0 = 0
        End Function
    End Class
End Namespace
