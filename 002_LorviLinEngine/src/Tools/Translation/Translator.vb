' Converts integers into list-numbering labels: bijective base-26 letters, Roman numerals and
' Chinese numerals. IntToChinese splits the decimal string into four-digit groups from the right
' and formats each with FormatThousands. It stacks each group's text with its unit so the groups
' come out most significant first.
Imports System.Text

Namespace Tools.Translation
    Public Class Translator
        Public Shared ReadOnly Alphabet As String() = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"}

        Public Shared Function IntToLetter(num As Integer) As String
            Dim s As String = ""
            While num > 0
                ' Bijective base 26: subtracting 1 before Mod maps 1 to 26 onto a to z with no
                ' zero digit. For 28, mod is 1 (b) and num becomes 1; then mod is 0 (a) and num
                ' becomes 0, giving ab. Zero or negatives skip the loop and return an empty
                ' string.
                Dim [mod] As Integer = (num - 1) Mod 26
                s = Alphabet([mod]) & s
                ' num - mod equals 26q + 1, where q is (num - 1) \ 26, and CInt rounds (26q + 1) /
                ' 26 back to q.
                num = CInt((num - [mod]) / 26)
            End While

            Return s
        End Function

        Public Shared Function IntToRoman(int As Integer) As String
            ' Only 1 to 3999 passes, and zero also gets the first message.
            If (int <= 0) Then Throw New Exception("Negative number cannot be converted to Roman Numbers")
            If (int >= 4000) Then Throw New Exception("Numbers over 4000 cannot be converted to Roman Numbers")

            Dim romans As String() = {"M", "CM", "D", "CD", "C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
            Dim decimals As Integer() = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
            Dim roman As String = ""
            Dim num As Integer = int

            ' Greedy over paired tables, largest first, with subtractive pairs included. For
            ' example, 1994 takes M, CM, XC, IV, giving MCMXCIV.
            For i As Integer = 0 To romans.Count() - 1
                While num >= decimals(i)
                    roman = roman & romans(i)
                    num = num - decimals(i)
                End While
            Next

            Return roman
        End Function


        Private Const TraditionalChineseZero As String = "零"

        Public Shared Function IntToChinese(number As Integer) As String
            ' Units for group 0, 1 and 2. An Integer has at most ten digits, so at most three
            ' groups occur and index 2 is the highest reached.
            Dim powerOfTenThousands As String() = {"", "万", "亿"}
            If number < 0 Then Throw New ArgumentOutOfRangeException("number", "Number was negative")
            If number = 0 Then Return TraditionalChineseZero
            Dim first = True
            Dim chineseStringBuilder As New StringBuilder()
            Dim numberString As String = number.ToString()
            ' Each nonzero group pushes its unit, then its text. A Stack enumerates newest first,
            ' so the output reads text before unit, with the highest group first.
            Dim thousands As New Stack(Of String)()
            Dim powerOfTenThousand As Integer = 0
            Dim lastThousand As Boolean = False
            Do While Not String.IsNullOrEmpty(numberString)
                Dim thousand As String
                If numberString.Length >= 4 Then
                    thousand = numberString.Substring(numberString.Length - 4)
                    numberString = numberString.Substring(0, numberString.Length - 4)
                Else
                    lastThousand = True
                    thousand = numberString
                    numberString = String.Empty
                End If

                Dim chineseThousand As String = FormatThousands(thousand, powerOfTenThousand, lastThousand)
                ' An all-zero group is pushed as a single 零 only after a nonzero lower group
                ' (first False), so 10000 gives 一万 with no trailing zero.
                If chineseThousand <> TraditionalChineseZero Then
                    thousands.Push(powerOfTenThousands(powerOfTenThousand))
                    thousands.Push(chineseThousand)
                    first = False
                Else
                    If Not first Then thousands.Push(chineseThousand)
                End If

                ' A group whose text starts with 零 sets first again, so a following all-zero group
                ' adds no second 零. For example, 100000001 gives 一亿零一.
                If chineseThousand(0) = TraditionalChineseZero Then first = True
                powerOfTenThousand += 1
            Loop

            For Each chineseThousand As String In thousands
                chineseStringBuilder.Append(chineseThousand)
            Next

            Return chineseStringBuilder.ToString()
        End Function

        Private Shared Function FormatThousands(digits As String, powerOfTenThousand As Integer, isLastThousand As Boolean) As String
            Dim numberOnDigits = digits
            ' An all-zero group collapses to one 零, which IntToChinese treats as the empty-group
            ' marker.
            If numberOnDigits.All(Function(d) d = "0") Then Return TraditionalChineseZero
            Dim traditionalChinese As String() = {"零", "一", "二", "三", "四", "五", "六", "七", "八", "九"}
            Dim powerOfTen As String() = {"", "十", "百", "千"}
            Dim last0 = False
            Dim chineseStringBuilder As New StringBuilder()
            Dim powerOfTenIndex = 0
            For Each num As Char In digits
                Dim numberIndex As Integer = Integer.Parse(num)
                Dim chinese As String = traditionalChinese(numberIndex)
                ' The place within the group, from 3 for thousands down to 0 for units, taken from
                ' the digit's position in the string.
                Dim numberPowerOfTen = digits.Length - powerOfTenIndex - 1
                ' Zeros are only remembered. One 零 is written before the next nonzero digit, so
                ' 1005 gives 一千零五 and trailing zeros add nothing.
                If num = "0" Then
                    last0 = True
                Else
                    If Not last0 Then
                        '如果入参的位数大于百位 (powerOfTen从0开始), 给2添加'两'的表示
                        'power 万两千万
                        '         2 0 0 0 0 0 0
                        If num = "2" AndAlso (powerOfTenThousand <> 2 OrElse numberPowerOfTen <> 1) AndAlso (powerOfTenThousand <> 1 OrElse numberPowerOfTen <> 1) AndAlso (powerOfTenThousand <> 0 OrElse numberPowerOfTen >= 2) Then
                            ' The condition uses 两 for hundreds and thousands in the lowest group,
                            ' and for any place but tens in higher groups. So 2 gives 二, 20 gives
                            ' 二十, 200 gives 两百 and 20000 gives 两万.
                            chinese = "两"
                        End If

                        chineseStringBuilder.Append(chinese).Append(powerOfTen(numberPowerOfTen))
                    Else
                        ' A digit right after zeros takes this branch, so it never becomes 两; for
                        ' example, 1002 gives 一千零二.
                        chineseStringBuilder.Append(TraditionalChineseZero).Append(chinese).Append(powerOfTen(numberPowerOfTen))
                        last0 = False
                    End If
                End If

                powerOfTenIndex += 1
            Next

            '最后一批次(万)
            '将所有的 '一十' 用 '十'替换.
            If isLastThousand Then chineseStringBuilder.Replace("一十", "十")
            ' For example, 12 is built as 一十二 and, as the top group, becomes 十二.
            Return chineseStringBuilder.ToString()
        End Function
    End Class
End Namespace
