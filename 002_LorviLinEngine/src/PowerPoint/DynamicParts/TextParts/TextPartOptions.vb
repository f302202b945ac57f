' Parses a comma-separated option string and applies date, number and list-separator formatting to
' a text value. Entries are split on commas not preceded by a backslash; an entry is found by a
' case-insensitive prefix of its key, and its value is whatever follows the first colon.
' ApplyOnText runs date formatting, then number formatting, then separator replacement, each on
' the previous result. Every step logs a warning and returns its input unchanged when it fails,
' and culture options fall back to the invariant culture.
Imports System.Text.RegularExpressions
Imports LorviLin.Common.Logging

Namespace PowerPoint.DynamicParts.TextParts
    ''' <summary>
    ''' Manages the options of a TextPart.
    ''' </summary>
    Public Class TextPartOptions
        ''' <summary>
        ''' Only the first colon splits key from value, so values such as a time format "HH:mm" keep
        ''' their own colons.
        ''' </summary>
        Private Const KeyValueSeparator As Char = ":"c
        Private Const DateFormatOptionKey As String = "DateFormat"
        Private Const SeparatorOptionKey As String = "Separator"
        Private Const DateCultureOptionKey As String = "DateCulture"
        Private Const NumberFormatOptionKey As String = "NumberFormat"
        Private Const NumberCultureOptionKey As String = "NumberCulture"
        ''' <summary>
        ''' Compared after removing every space and ignoring case, so "Format : Markdown" also
        ''' matches.
        ''' </summary>
        Private Const MarkdownOption As String = "format:markdown"
        ''' <summary>
        ''' The list separator that TryChangeSeparator swaps for the user's separator.
        ''' </summary>
        Friend Const ConstrainedTextListSeparator As String = "||"

        ''' <summary>
        ''' The lookbehind keeps "\," inside one entry; the backslash stays in the entry until
        ''' UnescapeBackslashes removes it.
        ''' </summary>
        Private Shared ReadOnly OptionsSeparator As New Regex("(?<!\\),", RegexOptions.Compiled)
        ''' <summary>
        ''' Matches a backslash followed by any other character and keeps only that character.
        ''' </summary>
        Private Shared ReadOnly UnescapeOptionValueRegex As New Regex("\\([^\\])", RegexOptions.Compiled)
        Private ReadOnly _options As IList(Of String)


        Public Shared Function FromOptionsString(optionsString As String) As TextPartOptions
            Return New TextPartOptions(OptionsSeparator.Split(optionsString))
        End Function

        Private Sub New(options As IList(Of String))
            _options = options
        End Sub

        Public Function ContainsMarkDownOption() As Boolean
            Return _options.Any(Function(o) String.Equals(o.Replace(" ", ""), MarkdownOption, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function ApplyOnText(text As String) As String
            Dim result = text
            ' Each enabled step receives the previous step's output.
            If HasOption(DateFormatOptionKey) Then
                result = TryChangeDateFormat(result)
            End If

            If HasOption(NumberFormatOptionKey) Then
                result = TryChangeNumberFormat(result)
            End If

            If HasOption(SeparatorOptionKey) Then
                result = TryChangeSeparator(result)
            End If

            Return result
        End Function

        Private Function HasOption(optionKey As String) As Boolean
            ' An entry counts when it starts with the key, ignoring leading spaces and case.
            Return _options.Any(Function(o) IsOption(o, optionKey))
        End Function

        Private Shared Function IsOption(optionString As String, optionKey As String) As Boolean
            Return optionString.TrimStart().StartsWith(optionKey, True, Nothing)
        End Function

        Private Function TryChangeDateFormat(text As String) As String
            Dim fullOptionFormat As String = GetOption(DateFormatOptionKey)
            Try
                Dim optionCultureString As String = GetOption(DateCultureOptionKey)

                ' Parsed with the invariant culture, so the incoming text must already be in an
                ' invariant form.
                Dim d As Date = Convert.ToDateTime(text, Globalization.CultureInfo.InvariantCulture)
                Dim optionFormatString As String = GetOptionValue(fullOptionFormat)

                Dim culture As Globalization.CultureInfo = TryGetCulture(optionCultureString)

                ' With no culture option the invariant culture is used.
                Return d.ToString(optionFormatString, culture)
            Catch ex As Exception
                Log.Warning($"Failed to apply date format {fullOptionFormat} to date {text}: {ex.Message}")
                ' Return original text if format operation fails.
                Return text
            End Try
        End Function

        Private Function TryChangeNumberFormat(text As String) As String
            Dim fullOptionFormat As String = GetOption(NumberFormatOptionKey)
            Try
                ' e.g. "1234.5" with NumberFormat:0.00 and no culture gives "1234.50".
                Dim doubleToFormat As Double = Convert.ToDouble(text, Globalization.CultureInfo.InvariantCulture)

                Dim optionFormatString As String = GetOptionValue(fullOptionFormat)
                ' Unescaping lets a format contain a comma written as "\,", which the split left
                ' in place.
                Dim formatString = UnescapeBackslashes(optionFormatString)
                Dim culture As Globalization.CultureInfo = TryGetCulture(GetOption(NumberCultureOptionKey))

                Return doubleToFormat.ToString(formatString, culture)
            Catch ex As Exception
                Log.Warning($"Failed to apply number format {fullOptionFormat} to number {text}: {ex.Message}")
                ' Return original text if format operation fails.
                Return text
            End Try
        End Function

        ' Only accessible for testing purposes.
        Friend Function TryChangeSeparator(text As String) As String
            Dim fullOptionFormat As String = GetOption(SeparatorOptionKey)
            Try
                ' Spaces around the value are kept, so "Separator:\, " turns "a||b" into "a, b".
                Dim separator As String = GetOptionValue(fullOptionFormat, True)
                Dim unescapedSeparator As String = UnescapeBackslashes(separator)

                Return text.Replace(ConstrainedTextListSeparator, unescapedSeparator)
            Catch ex As Exception
                Log.Warning($"Failed to apply separator {fullOptionFormat} to list {text}: {ex.Message}")
                ' Return original text if format operation fails.
                Return text
            End Try
        End Function

        Private Shared Function UnescapeBackslashes(text As String) As String
            ' e.g. "a\,b" becomes "a,b"; a doubled backslash left after this step collapses to
            ' one.
            Dim result = UnescapeOptionValueRegex.Replace(text, "$1")
            ' Second line to unescape "\\" into "\" after backslahes other than "\\" are unescaped.
            Return result.Replace("\\", "\")
        End Function

        Friend Function GetOption(optionKey As String) As String
            ' Returns Nothing when no entry matches; SingleOrDefault throws
            ' InvalidOperationException when more than one does.
            Return _options.SingleOrDefault(Function(o) IsOption(o, optionKey))
        End Function

        Private Shared Function GetOptionValue(optionKeyAndValue As String, Optional keepSpacesAround As Boolean = False) As String
            ' Without a colon, IndexOf returns -1 and the whole entry is returned.
            Dim fullValue As String = optionKeyAndValue.Substring(optionKeyAndValue.IndexOf(KeyValueSeparator) + 1)
            Return If(keepSpacesAround, fullValue, fullValue.Trim())
        End Function

        Private Shared Function TryGetCulture(cultureOption As String) As Globalization.CultureInfo
            ' A missing culture option and an unknown culture name both give the invariant
            ' culture; only the latter is logged.
            If String.IsNullOrEmpty(cultureOption) Then
                Return Globalization.CultureInfo.InvariantCulture
            End If

            Try
                Dim cultureString = GetOptionValue(cultureOption)
                Return Globalization.CultureInfo.CreateSpecificCulture(cultureString)
            Catch ex As Exception
                Log.Warning($"Failed to get culture from {cultureOption}: {ex.Message}")
                ' Return invariant culture if culture option is not valid.
                Return Globalization.CultureInfo.InvariantCulture
            End Try
        End Function
    End Class

End Namespace
